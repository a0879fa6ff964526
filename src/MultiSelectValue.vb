' Holds the values one property has across several selected items and reduces them to one display
' text. ToString gives the shared text, or a fixed marker when non-null values differ, and ToolTip
' uses that marker to list the distinct values line by line.
Imports System.Collections.Generic
Imports System.Linq

' ****************************************************************************************************************************
' ****************************************************************************************************************************
' Module for special handling in a MultiSelect File Property
' *****************************************************************************************************************************
' *****************************************************************************************************************************

Public Class MultiSelectValue
    Inherits List(Of Object)

    ''' <summary>
    ''' Marker returned by ToString when values differ; ToolTip compares against it.
    ''' </summary>
    Private Const VARIIERT = "**VARIIERT**"

    Private _StandardValues As String
    ''' <summary>
    ''' Standardvalues of this property as defined in the DTD
    ''' </summary>
    Public Property StandardValues As String
        Get
            Return _StandardValues
        End Get
        Set(ByVal value As String)
            _StandardValues = value
        End Set
    End Property


    Public Overrides Function ToString() As String
        Dim aktText As String = Nothing

        ' Null entries are skipped, so {"A", Nothing, "A"} yields "A" while {"A", "B"} yields the
        ' marker; an empty or all-null list yields Nothing.
        For Each newText In Me
            If newText IsNot Nothing Then
                If (aktText IsNot Nothing AndAlso newText.ToString <> aktText) Then
                    Return VARIIERT
                Else
                    aktText = newText.ToString
                End If
            End If
        Next

        Return aktText
    End Function

    Public Function ToStringArray() As String()
        ' Distinct uses each object's default equality; nulls become empty strings in the result.
        Dim liste = Me.Distinct().ToList()
        Dim newArray(liste.Count - 1) As String
        For i = 0 To liste.Count - 1
            newArray(i) = If(liste(i) Is Nothing, "", liste(i)).ToString
        Next

        Return newArray
    End Function

    Public ReadOnly Property ToolTip() As String
        Get
            If ToString() = VARIIERT Then
                Return Strings.Join(Me.Distinct().ToArray(), vbCrLf)
            Else
                Return Nothing
            End If
        End Get
    End Property

End Class

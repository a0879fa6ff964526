' Stand-in for the host framework's core services (logging, settings, session values, collected
' data values, collections, geometry, security, theming), which are not to be had.
Imports System.ComponentModel

Namespace ISH

    ''' <summary>
    ''' Logging. Entries go to standard error; ShowError also raises ErrorShown, which the host
    ''' answers with a message box.
    ''' </summary>
    Public Module LogHandler
        Public Event ErrorShown(ByVal source As Type, ByVal message As String, ByVal ex As Exception)

        Private Sub Write(ByVal level As String, ByVal source As Type, ByVal message As String, ByVal ex As Exception)
            Console.Error.WriteLine("{0:HH:mm:ss} {1} {2}: {3}{4}", Now, level, If(source Is Nothing, "", source.Name), message, If(ex Is Nothing, "", " (" & ex.Message & ")"))
        End Sub

        Public Sub LogDebug(ByVal source As Type, ByVal message As String)
            Write("DEBUG", source, message, Nothing)
        End Sub

        Public Sub LogError(ByVal source As Type, ByVal message As String, ByVal ex As Exception)
            Write("ERROR", source, message, ex)
        End Sub

        Public Sub ShowError(ByVal source As Type, ByVal message As String, ByVal ex As Exception)
            Write("ERROR", source, message, ex)
            RaiseEvent ErrorShown(source, message, ex)
        End Sub
    End Module

    ''' <summary>
    ''' Settings: key=value lines of a settings file. The file is the one named by the
    ''' environment variable RKVVIEW_SETTINGS, or set through Load.
    ''' </summary>
    Public Class PropertyService
        Private Shared m_Values As Dictionary(Of String, String)
        Private Shared ReadOnly m_Lock As New Object

        ''' <summary>Reads a settings file; later Get calls answer from it.</summary>
        Public Shared Sub Load(ByVal path As String)
            Dim d As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            If IO.File.Exists(path) Then
                For Each line As String In IO.File.ReadAllLines(path)
                    Dim t As String = line.Trim
                    If t = "" OrElse t.StartsWith("#") OrElse Not t.Contains("=") Then Continue For
                    d(t.Substring(0, t.IndexOf("=")).Trim) = t.Substring(t.IndexOf("=") + 1).Trim
                Next
            End If
            SyncLock m_Lock
                m_Values = d
            End SyncLock
        End Sub

        Public Shared Sub [Set](ByVal key As String, ByVal value As Object)
            SyncLock m_Lock
                If m_Values Is Nothing Then Load(Environment.GetEnvironmentVariable("RKVVIEW_SETTINGS"))
                m_Values(key) = Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
            End SyncLock
        End Sub

        Public Shared Function [Get](Of T)(ByVal key As String, ByVal defaultValue As T) As T
            SyncLock m_Lock
                If m_Values Is Nothing Then Load(Environment.GetEnvironmentVariable("RKVVIEW_SETTINGS"))
                If Not m_Values.ContainsKey(key) Then Return defaultValue
                Return CType(Convert.ChangeType(m_Values(key), GetType(T), Globalization.CultureInfo.InvariantCulture), T)
            End SyncLock
        End Function
    End Class

    ''' <summary>Values shared across the session, by key.</summary>
    Public Class SessionService
        Private Shared ReadOnly m_Values As New Dictionary(Of String, Object)

        Public Shared Sub [Set](ByVal key As String, ByVal value As Object)
            SyncLock m_Values
                m_Values(key) = value
            End SyncLock
        End Sub

        Public Shared Function [Get](ByVal key As String) As Object
            SyncLock m_Values
                Return If(m_Values.ContainsKey(key), m_Values(key), Nothing)
            End SyncLock
        End Function
    End Class

    ''' <summary>One published value of collected data, shown with an element's properties.</summary>
    Public Class PropertyValue
        Public Property Name As String
        Public Property Value As Object
        Public Property Description As String
        Public Property Category As String
        Public Property DisplayName As String
        Public Property TypeName As String

        Public Sub New(ByVal name As String, ByVal value As Object, ByVal description As String, ByVal category As String, ByVal displayName As String, ByVal typeName As String)
            Me.Name = name
            Me.Value = value
            Me.Description = description
            Me.Category = category
            Me.DisplayName = displayName
            Me.TypeName = typeName
        End Sub

        Public Overrides Function ToString() As String
            Return Convert.ToString(Value)
        End Function
    End Class

End Namespace

Namespace ISH.ISHCollections
    ''' <summary>A list of drawing elements (the selection, or all elements).</summary>
    Public Class ISHHashArrayList
        Inherits ArrayList
        Public Sub New()
        End Sub
        Public Sub New(ByVal items As ICollection)
            MyBase.New(items)
        End Sub
    End Class
End Namespace

Namespace ISH.ISHGeometrics
    Public Structure ISHPoint
        Public X As Double
        Public Y As Double
        Public Sub New(ByVal x As Double, ByVal y As Double)
            Me.X = x
            Me.Y = y
        End Sub
    End Structure
End Namespace

Namespace ISH.DataBase
    ''' <summary>Traces the queries of a session (kept as a list of texts).</summary>
    Public Class TraceInstance
        Public ReadOnly Property Entries As New List(Of String)
    End Class
End Namespace

Namespace ISH.ISH_Theming
    Public Class Theme
        Public Property BackColorDark As Color = SystemColors.Control
        Public Property BackColorLight As Color = SystemColors.Window
        Public Property TextColor As Color = SystemColors.ControlText
        Public Property DefaultFont As Font = SystemFonts.DefaultFont
        Public Property InfoColor As Color = SystemColors.Info
        Public Property AccentColor As Color = SystemColors.Highlight
    End Class

    Public Class Theming
        Public Shared Property CurrentTheme As New Theme
    End Class
End Namespace

Namespace ISH.Tools
    Public Class DataGridViewTools
        ''' <summary>Switches double buffering of a grid on or off.</summary>
        Public Shared Sub DoubleBuffered(ByVal grid As DataGridView, ByVal value As Boolean)
            GetType(DataGridView).GetProperty("DoubleBuffered", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(grid, value, Nothing)
        End Sub
    End Class
End Namespace

' Writes the room id of a single selected graph element to a text file at a path taken from the
' settings. Nothing is written for any other selection. All other interface members are empty, and
' its properties return Nothing.
Imports System.IO
Imports ISH
Imports ISH.ISH2DEngine.ISHDocuments
Imports ISH.ISH2DEngine.ISHGraphObjects
Imports ISH.PlugInLib
Imports ISH.XMLStructure
Imports ISH.XMLStructure.XMLDocument

Public Class RoomRkvIdExport
    Implements IPlugIn

    ''' <summary>
    ''' Read once when the instance is created; later changes to the setting are not seen. Defaults
    ''' to an empty string, which turns off writing.
    ''' </summary>
    Dim m_OutPutPath As String = PropertyService.Get("RKVView.IXTENOR.RoomExportPath", "")


    Public Sub New()
    End Sub

    Public Sub SelectedGraphElementsChanged(ByVal Elements As ISH.ISHCollections.ISHHashArrayList) Implements IPlugIn.SelectedGraphElementsChanged
        Try
            ' Selections that are empty or have more than one element leave the file as it is.
            If Elements IsNot Nothing AndAlso Elements.Count = 1 Then

                Dim selgbase As ISHGBase = CType(Elements(0), ISHGBase)
                ' Only elements with GewerkID 49 are exported.
                If selgbase.GewerkID = 49 Then
                    ' The old file is deleted before the id is read, so a failure after this point
                    ' leaves no file rather than the previous id.
                    If File.Exists(m_OutPutPath) = True Then
                        File.Delete(m_OutPutPath)
                    End If

                    Dim rkvid As String = selgbase.RKVId

                    ' With an empty path, nothing is written.
                    If Not String.IsNullOrEmpty(m_OutPutPath) Then
                        Dim sw As New StreamWriter(m_OutPutPath)
                        sw.WriteLine(rkvid)
                        sw.Close()
                    End If
                End If
            End If
        Catch ex As Exception
            ' Errors from the cast, the delete or the write are logged and not rethrown.
            LogHandler.LogError(GetType(RoomRkvIdExport), "Fehler beim schreiben der RKVId XML.", ex)
        End Try
    End Sub

    Public Sub CollectedDataChanged(ByVal sender As Object) Implements IPlugIn.CollectedDataChanged

    End Sub

    Public Property ContainerForm() As System.Windows.Forms.Form Implements IPlugIn.ContainerForm
        Get

        End Get
        Set(ByVal Value As System.Windows.Forms.Form)

        End Set
    End Property

    Public Property ContainerFormMenu() As System.Windows.Forms.MenuStrip Implements IPlugIn.ContainerFormMenu
        Get

        End Get
        Set(ByVal Value As System.Windows.Forms.MenuStrip)

        End Set
    End Property

    Public Property DockingForm() As WeifenLuo.WinFormsUI.Docking.IDockContent Implements IPlugIn.DockingForm
        Get

        End Get
        Set(ByVal Value As WeifenLuo.WinFormsUI.Docking.IDockContent)
            'Not implemented
        End Set
    End Property

    Public Sub GraphDocChanged(ByVal GraphDoc As ISH.ISH2DEngine.ISHDocuments.ISHGDocument) Implements IPlugIn.GraphDocChanged

    End Sub

    Public Sub InitializeContainerForm() Implements IPlugIn.InitializeContainerForm

    End Sub

    Public Function InitializePlugIn(ByVal GraphDoc As ISH.ISH2DEngine.ISHDocuments.ISHGDocument, ByVal CurrXMLDoc As ISH.XMLStructure.XMLDocument.XMLDoc) As Boolean Implements IPlugIn.InitializePlugIn

    End Function

    Public Event PlugInClosed As ISH.PlugInLib.PlugInClosedHandler Implements IPlugIn.PlugInClosed

    Public Event PlugInError As ISH.PlugInLib.PlugInErrorHandler Implements IPlugIn.PlugInError

    ''' <summary>
    ''' The getter returns Nothing and the setter discards the value.
    ''' </summary>
    Public Property PlugInManager() As ISH.PlugInLib.PlugInManager Implements IPlugIn.PlugInManager
        Get

        End Get
        Set(ByVal Value As ISH.PlugInLib.PlugInManager)
            'Not implemented
        End Set
    End Property

    Public Sub PublishInformation(ByVal Receiver As String, ByVal Sender As String, ByVal Key As String, ByVal Data As Object) Implements IPlugIn.PublishInformation

    End Sub

    Public Function QueryInformation(ByVal Key As String, ByVal Queried As String, ByVal sender As String) As Object Implements IPlugIn.QueryInformation

    End Function

    Public Function ShutDownPlugIn() As Boolean Implements IPlugIn.ShutDownPlugIn
        Return True
    End Function

    Public Sub UpgradeElementProperties(ByVal BaseElement As ISH.ISH2DEngine.ISHGraphObjects.ISHGBase, ByVal Values As ISH.XMLStructure.ISHTypeDescriptor) Implements IPlugIn.UpgradeElementProperties

    End Sub

    Public Sub UpgradeTypeDescriptorBeforSelect(ByVal SelectedObject As ISH.XMLStructure.ISHTypeDescriptor) Implements IPlugIn.UpgradeTypeDescriptorBeforSelect

    End Sub

    Public Sub XMLDocChanged(ByVal CurrXMLDoc As ISH.XMLStructure.XMLDocument.XMLDoc) Implements IPlugIn.XMLDocChanged

    End Sub
End Class

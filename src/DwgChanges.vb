' Registers a drawing-changes plug-in with the host by implementing IPlugIn, but every member is
' empty. Its events are declared and never raised, its property getters return Nothing, its
' setters store nothing, and notifications from the host are ignored. The one member with
' behaviour is ShutDownPlugIn, which lets the host close the plug-in by returning True.
Imports ISH.ISH2DEngine.ISHDocuments
Imports ISH.ISH2DEngine.ISHGraphObjects
Imports ISH.XMLStructure
Imports ISH.XMLStructure.XMLDocument
Imports System.Windows.Forms
Imports ISH.PlugInLib
Imports WeifenLuo.WinFormsUI.Docking
Imports ISH.ISHCollections

#Region "ENUMS / DELEGATES / EVENTARGS"
#End Region
#Region "STRUCTS"
#End Region
Public Class DwgChanges
    Implements IPlugIn


    Public Event PlugInClosed As PlugInClosedHandler Implements IPlugIn.PlugInClosed
    Public Event PlugInError As PlugInErrorHandler Implements IPlugIn.PlugInError

    Public Sub CollectedDataChanged(sender As Object) Implements IPlugIn.CollectedDataChanged

    End Sub

    ''' <summary>
    ''' Neither accessor holds any state, so a form assigned here is not kept and reading the
    ''' property yields Nothing. The same holds for the three properties below.
    ''' </summary>
    Public Property ContainerForm As Form Implements IPlugIn.ContainerForm
        Get
        End Get
        Set(value As Form)
        End Set
    End Property

    Public Property ContainerFormMenu As MenuStrip Implements IPlugIn.ContainerFormMenu
        Get
        End Get
        Set(value As MenuStrip)
        End Set
    End Property

    Public Property DockingForm As IDockContent Implements IPlugIn.DockingForm
        Get
        End Get
        Set(value As IDockContent)
        End Set
    End Property

    Public Property PlugInManager As PlugInManager Implements IPlugIn.PlugInManager
        Get
        End Get
        Set(value As PlugInManager)
        End Set
    End Property

    Public Sub GraphDocChanged(GraphDoc As ISHGDocument) Implements IPlugIn.GraphDocChanged

    End Sub

    Public Sub InitializeContainerForm() Implements IPlugIn.InitializeContainerForm

    End Sub

    ''' <summary>
    ''' With no Return statement, the function yields the Boolean default, False, whatever documents
    ''' are passed.
    ''' </summary>
    Public Function InitializePlugIn(GraphDoc As ISHGDocument, CurrXMLDoc As XMLDoc) As Boolean Implements IPlugIn.InitializePlugIn

    End Function


    ''' <summary>
    ''' Returns Nothing for any key, because no value is ever assigned to the result.
    ''' </summary>
    Public Function QueryInformation(Key As String, Queried As String, sender As String) As Object Implements IPlugIn.QueryInformation

    End Function

    Public Sub PublishInformation(Receiver As String, Sender As String, Key As String, Data As Object) Implements IPlugIn.PublishInformation

    End Sub

    Public Sub SelectedGraphElementsChanged(Elements As ISHHashArrayList) Implements IPlugIn.SelectedGraphElementsChanged

    End Sub

    ''' <summary>
    ''' Always reports success, so shutdown is never held up by this plug-in.
    ''' </summary>
    Public Function ShutDownPlugIn() As Boolean Implements IPlugIn.ShutDownPlugIn
        Return True
    End Function


    Public Sub UpgradeTypeDescriptorBeforSelect(SelectedObject As ISHTypeDescriptor) Implements IPlugIn.UpgradeTypeDescriptorBeforSelect

    End Sub

    Public Sub XMLDocChanged(CurrXMLDoc As XMLDoc) Implements IPlugIn.XMLDocChanged

    End Sub

    Public Sub UpgradeElementProperties(BaseElement As ISHGBase, Values As ISHTypeDescriptor) Implements IPlugIn.UpgradeElementProperties

    End Sub
End Class

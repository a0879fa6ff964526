Imports System.IO
Imports ISH.ISH2DEngine
Imports ISH.ISH2DEngine.ISHDocuments
Imports ISH.ISH2DEngine.ISHGraphObjects
Imports ISH.Base.lib
Imports ISH.BLL
Imports ISH.BLL.Common
Imports ISH.CollectedData
Imports ISH.ISHCollections
Imports ISH.CollectedData.XDIN
Imports ISH.PlugInLib
Imports ISH.XMLStructure
Imports ISH.XMLStructure.SAIModel
Imports ISH.XMLStructure.XMLDocument
Imports WeifenLuo.WinFormsUI.Docking


''' <summary>
''' IFC Plugin
''' </summary>
<PlugInInfo(IFC.ProvidedName, False, "", True, "_B")>
Public Class IFC
    Implements IPlugIn

    Private Const IFCDefaultHeight As Double = 10.0 ' Meter
    Private m_ds As ISHDataSource
    Private m_Pthread As Threading.Thread
    Private m_PluginManager As PlugInManager

    ''' <summary>
    ''' The plug-in name is a constant because the PlugInInfo attribute on this class takes it
    ''' as an argument, and attribute arguments must be known at compile time.
    ''' </summary>
    Friend Const ProvidedName As String = "IFC"

    ''' <summary>
    ''' Initializes a new instance of the <see cref="IFC"/> class.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="IFC"/> class.
    ''' </summary>
    ''' <param name="ds">The ds.</param>
    Public Sub New(ds As ISHDataSource)
        ' The parameterless constructor runs first, so any setup placed there also applies
        ' when a data source is passed in.
        Me.New()
        m_ds = ds
    End Sub

    ''' <summary>
    ''' Collecteds the data changed.
    ''' </summary>
    ''' <param name="sender">The sender.</param>
    Public Sub CollectedDataChanged(sender As Object) Implements IPlugIn.CollectedDataChanged

    End Sub

    ''' <summary>
    ''' Gets or sets the container form.
    ''' </summary>
    ''' <value>
    ''' The container form.
    ''' </value>
    Public Property ContainerForm() As Windows.Forms.Form Implements IPlugIn.ContainerForm
        Get
            ' The plug-in has no window of its own. The setter discards the assigned value, so
            ' this getter always returns Nothing.
            Return Nothing
        End Get
        Set
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the container form menu.
    ''' </summary>
    ''' <value>
    ''' The container form menu.
    ''' </value>
    Public Property ContainerFormMenu() As System.Windows.Forms.MenuStrip Implements IPlugIn.ContainerFormMenu
        Get
            ' The plug-in has no menu. A menu assigned here is discarded, so Nothing is always
            ' returned.
            Return Nothing
        End Get
        Set
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the docking form.
    ''' </summary>
    ''' <value>
    ''' The docking form.
    ''' </value>
    Public Property DockingForm() As WeifenLuo.WinFormsUI.Docking.IDockContent Implements IPlugIn.DockingForm
        Get
            ' The plug-in offers no docking content. The setter ignores its value, so the host
            ' always gets Nothing back.
            Return Nothing
        End Get
        Set
        End Set
    End Property

    ''' <summary>
    ''' Graphs the document changed.
    ''' </summary>
    ''' <param name="GraphDoc">The graph document.</param>
    Public Sub GraphDocChanged(GraphDoc As ISHGDocument) Implements IPlugIn.GraphDocChanged
    End Sub

    ''' <summary>
    ''' Initializes the container form.
    ''' </summary>
    Public Sub InitializeContainerForm() Implements IPlugIn.InitializeContainerForm
    End Sub

    ''' <summary>
    ''' Initializes the plug in.
    ''' </summary>
    ''' <param name="GraphDoc">The graph document.</param>
    ''' <param name="CurrXMLDoc">The current XML document.</param>
    ''' <returns></returns>
    Public Function InitializePlugIn(GraphDoc As ISHGDocument, CurrXMLDoc As XMLDoc) As Boolean Implements IPlugIn.InitializePlugIn
    End Function


    ''' <summary>
    ''' Occurs when the plug in is closed.
    ''' </summary>
    Public Event PlugInClosed As PlugInClosedHandler Implements IPlugIn.PlugInClosed


    ''' <summary>
    ''' Occurs when an error occurs in the plug in.
    ''' </summary>
    Public Event PlugInError As PlugInErrorHandler Implements IPlugIn.PlugInError

    ''' <summary>
    ''' Publishes the information.
    ''' </summary>
    ''' <param name="Receiver">The receiver.</param>
    ''' <param name="Sender">The sender.</param>
    ''' <param name="Key">The key.</param>
    ''' <param name="Data">The data.</param>
    Public Sub PublishInformation(Receiver As String, Sender As String, Key As String, Data As Object) Implements IPlugIn.PublishInformation
    End Sub

    ''' <summary>
    ''' Queries the information.
    ''' </summary>
    ''' <param name="Key">The key.</param>
    ''' <param name="Queried">The queried module.</param>
    ''' <param name="sender">The sender.</param>
    ''' <returns>the data</returns>
    Public Function QueryInformation(Key As String, Queried As String, sender As String) As Object Implements IPlugIn.QueryInformation
    End Function

    ''' <summary>
    ''' Selecteds the graph elements changed.
    ''' </summary>
    ''' <param name="Elements">The elements.</param>
    Public Sub SelectedGraphElementsChanged(Elements As ISHHashArrayList) Implements IPlugIn.SelectedGraphElementsChanged

    End Sub

    ''' <summary>
    ''' Shuts down plug in.
    ''' </summary>
    ''' <returns></returns>
    Public Function ShutDownPlugIn() As Boolean Implements IPlugIn.ShutDownPlugIn
        ' The plug-in holds no thread or window to release, so it always agrees to shut down.
        Return True
    End Function

    ''' <summary>
    ''' Upgrades the type descriptor before select.
    ''' </summary>
    ''' <param name="SelectedObject">The selected object.</param>
    Public Sub UpgradeTypeDescriptorBeforSelect(SelectedObject As ISHTypeDescriptor) Implements IPlugIn.UpgradeTypeDescriptorBeforSelect

    End Sub

    ''' <summary>
    ''' Gets or sets the plug in manager.
    ''' </summary>
    ''' <value>
    ''' The plug in manager.
    ''' </value>
    Public Property PlugInManager As PlugInManager Implements IPlugIn.PlugInManager
        Get
            Return m_PluginManager
        End Get
        Set(value As PlugInManager)
            m_PluginManager = value
        End Set
    End Property

    ''' <summary>
    ''' Files the opened.
    ''' </summary>
    ''' <param name="CurrXMLDoc">The current XML document.</param>
    Public Sub XMLDocChanged(CurrXMLDoc As XMLDoc) Implements IPlugIn.XMLDocChanged
        ' Every exception here is logged rather than raised, so a failing model file does not
        ' propagate to the host that is opening the drawing. A Nothing XMLPath also lands in
        ' this handler, because GetDirectoryName returns Nothing and Path.Combine then throws.
        Try

            'Datei suchen
            Dim ifcFile As String = Path.Combine(Path.GetDirectoryName(CurrXMLDoc.XMLPath), Path.GetFileNameWithoutExtension(CurrXMLDoc.XMLPath)) & ".ifc"

            ' The model file must sit beside the drawing with the same base name. For example,
            ' "C:\Plans\EG.xml" looks for "C:\Plans\EG.ifc". If that file is missing, the
            ' drawing opens without any message.
            If File.Exists(ifcFile) Then
                ReadIfc(CurrXMLDoc, ifcFile)
            End If

        Catch ex As Exception
            ' This type is passed as the log source, so the message can be traced back to this
            ' plug-in.
            ISH.LogHandler.ShowError(GetType(IFC), "Fehler beim Lesen der IFC Daten!", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Upgrades the element properties.
    ''' </summary>
    ''' <param name="BaseElement">The base element.</param>
    ''' <param name="Values">The values.</param>
    Public Sub UpgradeElementProperties(BaseElement As ISHGBase, Values As ISHTypeDescriptor) Implements IPlugIn.UpgradeElementProperties
    End Sub

    ''' <summary>
    ''' Reads the ifc.
    ''' </summary>
    ''' <param name="xMLDoc">The XML document.</param>
    ''' <param name="ifcPath">The ifc path.</param>
    Public Shared Sub ReadIfc(ByVal xMLDoc As XMLDoc, ByVal ifcPath As String)

    End Sub

    ''' <summary>
    ''' Writes the ifc.
    ''' </summary>
    ''' <param name="ifcPath">The ifc path.</param>
    Public Shared Sub WriteIfc(ByVal ifcPath As String)

    End Sub

End Class

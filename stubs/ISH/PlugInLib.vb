' Stand-in for the host framework's plug-in library (ISH.PlugInLib), which is not to be had.
' It holds the plug-in contracts the plug-ins implement and the plug-in manager the host hands them:
' extension points, search providers, the property grid, data providers and the collected data
' that plug-ins publish for each other.
Imports System.ComponentModel
Imports ISH.ISH2DEngine.ISHDocuments
Imports ISH.ISH2DEngine.ISHGraphObjects
Imports ISH.ISHCollections
Imports ISH.XMLStructure
Imports ISH.XMLStructure.XMLDocument
Imports ISH.PlugInLib.Infrastructure

Namespace ISH.PlugInLib

    Public Delegate Sub PlugInClosedHandler(ByVal sender As Object)
    Public Delegate Sub PlugInErrorHandler(ByVal sender As Object, ByVal ex As Exception)

    ''' <summary>Marks a class the host loads as a plug-in.</summary>
    <AttributeUsage(AttributeTargets.Class)>
    Public Class PlugInInfoAttribute
        Inherits Attribute
        Public ReadOnly Property Name As String
        Public ReadOnly Property Description As String
        Public ReadOnly Property IsDocked As Boolean
        Public ReadOnly Property Visible As Boolean
        Public ReadOnly Property Key As String

        Public Sub New(ByVal name As String, ByVal isDocked As Boolean, ByVal description As String, ByVal visible As Boolean, Optional ByVal key As String = "")
            Me.Name = name
            Me.IsDocked = isDocked
            Me.Description = description
            Me.Visible = visible
            Me.Key = key
        End Sub
    End Class

    Public Interface INormalPlugIn
        Property ContainerForm As Form
        Property ContainerFormMenu As MenuStrip
        Property DockingForm As WeifenLuo.WinFormsUI.Docking.IDockContent
        Sub GraphDocChanged(ByVal GraphDoc As ISHGDocument)
        Sub InitializeContainerForm()
        Function InitializePlugIn(ByVal GraphDoc As ISHGDocument, ByVal CurrXMLDoc As XMLDoc) As Boolean
        Sub UpgradeTypeDescriptorBeforSelect(ByVal SelectedObject As ISHTypeDescriptor)
    End Interface

    Public Interface IPlugIn
        Inherits INormalPlugIn
        Event PlugInClosed As PlugInClosedHandler
        Event PlugInError As PlugInErrorHandler
        Property PlugInManager As PlugInManager
        Sub CollectedDataChanged(ByVal sender As Object)
        Sub PublishInformation(ByVal Receiver As String, ByVal Sender As String, ByVal Key As String, ByVal Data As Object)
        Function QueryInformation(ByVal Key As String, ByVal Queried As String, ByVal sender As String) As Object
        Function ShutDownPlugIn() As Boolean
        Sub SelectedGraphElementsChanged(ByVal Elements As ISHHashArrayList)
        Sub XMLDocChanged(ByVal CurrXMLDoc As XMLDoc)
        Sub UpgradeElementProperties(ByVal BaseElement As ISHGBase, ByVal Values As ISHTypeDescriptor)
    End Interface

    ''' <summary>The host's property panel contract.</summary>
    Public Interface IPropertyGrid
        Property SelectedObject As Object
        Property SelectedObjects As Object()
        Property SelectedBaseElement As Object
        Sub DrawingChanged()
    End Interface

    ''' <summary>Writes edited element data back to where the elements come from.</summary>
    Public Interface IElementsDataProvider
        Sub PublishData(ByVal Elements As List(Of ISHGBase))
    End Interface

    ''' <summary>A user-control plug-in whose IPlugIn members do nothing unless overridden.</summary>
    Public Class AbstractPlugInUC
        Inherits UserControl
        Implements IPlugIn

        Public Event PlugInClosed As PlugInClosedHandler Implements IPlugIn.PlugInClosed
        Public Event PlugInError As PlugInErrorHandler Implements IPlugIn.PlugInError

        Public Overridable Property PlugInManager As PlugInManager Implements IPlugIn.PlugInManager
        Public Overridable Property ContainerForm As Form Implements INormalPlugIn.ContainerForm
        Public Overridable Property ContainerFormMenu As MenuStrip Implements INormalPlugIn.ContainerFormMenu
        Public Overridable Property DockingForm As WeifenLuo.WinFormsUI.Docking.IDockContent Implements INormalPlugIn.DockingForm

        Public Overridable Sub CollectedDataChanged(ByVal sender As Object) Implements IPlugIn.CollectedDataChanged
        End Sub
        Public Overridable Sub GraphDocChanged(ByVal GraphDoc As ISHGDocument) Implements INormalPlugIn.GraphDocChanged
        End Sub
        Public Overridable Sub InitializeContainerForm() Implements INormalPlugIn.InitializeContainerForm
        End Sub
        Public Overridable Function InitializePlugIn(ByVal GraphDoc As ISHGDocument, ByVal CurrXMLDoc As XMLDoc) As Boolean Implements INormalPlugIn.InitializePlugIn
            Return True
        End Function
        Public Overridable Sub PublishInformation(ByVal Receiver As String, ByVal Sender As String, ByVal Key As String, ByVal Data As Object) Implements IPlugIn.PublishInformation
        End Sub
        Public Overridable Function QueryInformation(ByVal Key As String, ByVal Queried As String, ByVal sender As String) As Object Implements IPlugIn.QueryInformation
            Return Nothing
        End Function
        Public Overridable Sub SelectedGraphElementsChanged(ByVal Elements As ISHHashArrayList) Implements IPlugIn.SelectedGraphElementsChanged
        End Sub
        Public Overridable Function ShutDownPlugIn() As Boolean Implements IPlugIn.ShutDownPlugIn
            Return True
        End Function
        Public Overridable Sub UpgradeTypeDescriptorBeforSelect(ByVal SelectedObject As ISHTypeDescriptor) Implements INormalPlugIn.UpgradeTypeDescriptorBeforSelect
        End Sub
        Public Overridable Sub UpgradeElementProperties(ByVal BaseElement As ISHGBase, ByVal Values As ISHTypeDescriptor) Implements IPlugIn.UpgradeElementProperties
        End Sub
        Public Overridable Sub XMLDocChanged(ByVal CurrXMLDoc As XMLDoc) Implements IPlugIn.XMLDocChanged
        End Sub
    End Class

    ''' <summary>
    ''' The host's plug-in manager: one instance per process. The host adds the loaded plug-ins to
    ''' PlugIns, registers its extension points, and the plug-ins publish and query through it.
    ''' </summary>
    Public Class PlugInManager
        Private Shared m_Instance As PlugInManager
        Private ReadOnly m_Lock As New Object

        Public Shared ReadOnly Property Instance As PlugInManager
            Get
                If m_Instance Is Nothing Then m_Instance = New PlugInManager
                Return m_Instance
            End Get
        End Property

        ''' <summary>Starts a fresh manager (a new host start).</summary>
        Public Shared Sub Reset()
            m_Instance = New PlugInManager
        End Sub

        Public Event ExtensionPointChangedEvent As EventHandler(Of ExtensionPointChangedEventArgs)

        Public ReadOnly Property PlugIns As New List(Of IPlugIn)
        Public ReadOnly Property ExtensionPoints As New Dictionary(Of String, Object)
        Public ReadOnly Property SearchProviders As New Dictionary(Of String, ISH.Search.SearchProviderBase)
        Public ReadOnly Property ElementsDataProviders As New Dictionary(Of String, IElementsDataProvider)
        Public Property SecurityProvider As Global.ISH.Security.SecurityProvider = New Global.ISH.Security.SecurityProvider
        Public Property PropertyGrid As IPropertyGrid
        Public Property DBTrace As ISH.DataBase.TraceInstance

        ''' <summary>The collected data: receiver → key → published data.</summary>
        Public ReadOnly Property CollectedData As New Dictionary(Of String, Dictionary(Of String, Object))

        ''' <summary>Registers an extension point and tells every listener about it.</summary>
        Public Sub RegisterExtensionPoint(ByVal name As String, ByVal extensionPoint As Object)
            ExtensionPoints(name) = extensionPoint
            RaiseEvent ExtensionPointChangedEvent(Me, New ExtensionPointChangedEventArgs(name, extensionPoint))
        End Sub

        ''' <summary>The value sets as each sender published them: receiver, key and sender (tab-separated) to a copy of the set.</summary>
        Private ReadOnly m_Sets As New Dictionary(Of String, Dictionary(Of String, PropertyValue))

        ''' <summary>
        ''' Hands the data to every loaded plug-in, keeps it per receiver and key and then tells
        ''' every plug-in that the collected data changed. A value set is kept per sender as a copy
        ''' (publishers may clear or reuse theirs) and CollectedData holds the union of the senders'
        ''' sets for that receiver and key; Nothing as data withdraws the sender's set (the key
        ''' when no set is left).
        ''' </summary>
        Public Sub PublishInformation(ByVal Receiver As String, ByVal Sender As String, ByVal Key As String, ByVal Data As Object)
            SyncLock m_Lock
                If Key IsNot Nothing Then
                    If Not CollectedData.ContainsKey(Receiver) Then CollectedData(Receiver) = New Dictionary(Of String, Object)
                    Dim prefix As String = Receiver & vbTab & Key & vbTab
                    If Data Is Nothing OrElse TypeOf Data Is Dictionary(Of String, PropertyValue) Then
                        If Data Is Nothing Then
                            m_Sets.Remove(prefix & Sender)
                        Else
                            m_Sets(prefix & Sender) = New Dictionary(Of String, PropertyValue)(DirectCast(Data, Dictionary(Of String, PropertyValue)))
                        End If
                        Dim sets = m_Sets.Where(Function(kv) kv.Key.StartsWith(prefix)).Select(Function(kv) kv.Value).ToList
                        If sets.Count = 0 Then
                            CollectedData(Receiver).Remove(Key)
                        Else
                            Dim union As New Dictionary(Of String, PropertyValue)
                            For Each kv In sets.SelectMany(Function(d) d)
                                union(kv.Key) = kv.Value
                            Next
                            CollectedData(Receiver)(Key) = union
                        End If
                    Else
                        CollectedData(Receiver)(Key) = Data
                    End If
                End If
            End SyncLock
            For Each p As IPlugIn In PlugIns.ToArray
                p.PublishInformation(Receiver, Sender, Key, Data)
            Next
            For Each p As IPlugIn In PlugIns.ToArray
                p.CollectedDataChanged(Sender)
            Next
        End Sub

        ''' <summary>Asks every plug-in; the first answer that is not Nothing counts.</summary>
        Public Function QueryInformation(ByVal Key As String, ByVal Queried As String, ByVal sender As String) As Object
            For Each p As IPlugIn In PlugIns.ToArray
                Dim r As Object = p.QueryInformation(Key, Queried, sender)
                If r IsNot Nothing Then Return r
            Next
            Return Nothing
        End Function

        ''' <summary>The data published for one key, merged over all receivers.</summary>
        Public Function GetCollectedData(ByVal Key As String) As Dictionary(Of String, PropertyValue)
            Dim result As New Dictionary(Of String, PropertyValue)
            SyncLock m_Lock
                For Each r In CollectedData.Values
                    If r.ContainsKey(Key) AndAlso TypeOf r(Key) Is Dictionary(Of String, PropertyValue) Then
                        For Each kv In DirectCast(r(Key), Dictionary(Of String, PropertyValue))
                            result(kv.Key) = kv.Value
                        Next
                    End If
                Next
            End SyncLock
            Return result
        End Function

        Public Shared Property AppDataPath As String = IO.Path.Combine(IO.Path.GetTempPath(), "RKVView")
        Public Shared Property LibCefPath As String = AppDomain.CurrentDomain.BaseDirectory
        Public Shared Property ReportsPath As String = IO.Path.Combine(IO.Path.GetTempPath(), "RKVView", "Reports")
        Public Shared Property OnlineHelpURL As String = "help/"

        ''' <summary>Shows a help topic through the control's help provider.</summary>
        Public Shared Sub ShowHelp(ByVal parent As Control, ByVal topic As String)
            Help.ShowHelp(parent, OnlineHelpURL, topic)
        End Sub
    End Class

End Namespace

Namespace ISH.PlugInLib.Infrastructure

    Public Class ExtensionPointChangedEventArgs
        Inherits EventArgs
        Public ReadOnly Property Name As String
        Public ReadOnly Property ExtensionPoint As Object
        Public Sub New(ByVal name As String, ByVal extensionPoint As Object)
            Me.Name = name
            Me.ExtensionPoint = extensionPoint
        End Sub
    End Class

    ''' <summary>The names of the host's extension points.</summary>
    Public Class ExtensionPoints
        Public Const RKVView_MainMenu As String = "RKVView.MainMenu"
        Public Const RKVView_StatusStrip As String = "RKVView.StatusStrip"
        Public Const RKVView_FileLinkContainer_Main As String = "RKVView.FileLinkContainer.Main"
        Public Const RKVView_PropertyDoc_MainWindow As String = "RKVView.PropertyDoc.MainWindow"
        Public Const RKVView_PropertyDoc_Toolstrip As String = "RKVView.PropertyDoc.Toolstrip"
    End Class

    ''' <summary>Setting keys of the host.</summary>
    Public Class Configs
        Public Const RKVView_ServerLinks_DestPath As String = "RKVView.ServerLinks.DestPath"
        Public Const RKVView_Documents_DocServerPath As String = "RKVView.Documents.DocServerPath"
        Public Const RKVView_Documents_DocServerVerifyPath As String = "RKVView.Documents.DocServerVerifyPath"
        Public Const RKVView_Documents_Timeout As String = "RKVView.Documents.Timeout"
    End Class

End Namespace

' Hosts a property grid as a docked plug-in panel and keeps it in step with the editor. A document
' change makes the grid redraw. A selection change shows either the theme field values of the
' single selected element's attached node or all selected elements together.
Imports ISH.PlugInLib
Imports ISH.ISHObjectLibrary
Imports ISH.XMLStructure
Imports ISH.ISH2DEngine
Imports ISH.ISH2DEngine.ISHElements
Imports ISH.ISH2DEngine.ISHGraphObjects
Imports ISH.ISHCollections
Imports Microsoft.Windows.Controls.PropertyGrid
<PlugInInfoAttribute("Eigenschaften", False, "", False)> _
Public Class WPFPropertyDoc
    Inherits AbstractPlugInUC
	
    Private m_PropertyGrid As ISH.PlugInLib.IPropertyGrid
	
	Public Sub New()
		
		' Dieser Aufruf ist für den Designer erforderlich.
		InitializeComponent()
		
		Dim pg As PropertyGrid = New PropertyGrid()
		
		Me.Controls.Add(pg)
		pg.Dock = DockStyle.Fill 
		m_PropertyGrid = pg
	End Sub
	
	Public Overrides Sub XMLDocChanged(ByVal CurrXMLDoc As ISH.XMLStructure.XMLDocument.XMLDoc)
		
		m_PropertyGrid.DrawingChanged()
	End Sub
	
	Public Overrides Sub SelectedGraphElementsChanged(ByVal Elements As ISH.ISHCollections.ISHHashArrayList)
		
		If Not (Elements Is Nothing) Then
			If Elements.Count = 1 Then
				Dim gel As ISHGBase 
				gel = Elements(0)
				' A single element without attached objects leaves the grid showing its previous
				' selection.
				If gel.AttachedObjects Is Nothing = False Then 
					Dim g As ISHGraphNode = CType(gel.AttachedObjects, ISHGraphNode)
					m_PropertyGrid.SelectedObject = g.ThemeFieldValues
				End If
				
			Else
				m_PropertyGrid.SelectedObjects = Elements.ToArray
			End If
		Else
			m_PropertyGrid.SelectedObject = Nothing
			m_PropertyGrid.SelectedObjects = Nothing 
		End If
	End Sub
End Class

' Stand-in for the Extended WPF Toolkit's property grid (assembly WPFToolkit.Extended), which is not
' served. Only the members the plug-ins name. WPF does not run under Mono: the editor types below
' keep their WPF-typed members behind Object fields, so that they load without WPF.
Namespace Microsoft.Windows.Controls.PropertyGrid

    ''' <summary>The WPF property grid control named in WPFPropGrid.xaml.</summary>
    Public Class PropertyGrid
        Inherits System.Windows.Controls.Control

        Public Property SelectedObject As Object
        Public ReadOnly Property EditorDefinitions As New List(Of EditorDefinition)
    End Class

    ''' <summary>Which editor type edits values of which target type.</summary>
    Public Class EditorDefinition
        Public Property EditorType As Type
        Public Property TargetType As Type
    End Class

    ''' <summary>One row of the grid: the edited value and its read-only flag.</summary>
    Public Class PropertyItem
        Public Property Value As Object
        Public Property IsReadOnly As Boolean
    End Class

End Namespace

Namespace Microsoft.Windows.Controls.PropertyGrid.Editors

    ''' <summary>An editor that shows a value in a text box and binds it to the property item.</summary>
    Public Class TextBoxEditor
        Private m_Editor As Object
        Private m_ValueProperty As Object
        Private m_Item As PropertyItem

        Protected Property Editor As System.Windows.Controls.TextBox
            Get
                If m_Editor Is Nothing Then m_Editor = New System.Windows.Controls.TextBox
                Return CType(m_Editor, System.Windows.Controls.TextBox)
            End Get
            Set(value As System.Windows.Controls.TextBox)
                m_Editor = value
            End Set
        End Property

        Protected Property ValueProperty As System.Windows.DependencyProperty
            Get
                Return CType(m_ValueProperty, System.Windows.DependencyProperty)
            End Get
            Set(value As System.Windows.DependencyProperty)
                m_ValueProperty = value
            End Set
        End Property

        ''' <summary>Builds the editor for an item: the value property is chosen, then bound.</summary>
        Public Function ResolveEditor(ByVal propertyItem As PropertyItem) As Object
            SetValueDependencyProperty()
            ResolveValueBinding(propertyItem)
            Return Editor
        End Function

        Protected Overridable Sub SetValueDependencyProperty()
            ValueProperty = System.Windows.Controls.TextBox.TextProperty
        End Sub

        Protected Overridable Sub ResolveValueBinding(ByVal propertyItem As PropertyItem)
            m_Item = propertyItem
            Editor.SetValue(ValueProperty, If(propertyItem.Value Is Nothing, "", propertyItem.Value.ToString()))
        End Sub
    End Class

End Namespace

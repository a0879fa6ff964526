' Property-grid text editor for MultiSelectValue properties that shows the value's ToolTip and
' honours the item's read-only flag.
Imports Microsoft.Windows.Controls.PropertyGrid
Imports Microsoft.Windows.Controls.PropertyGrid.Editors


Public Class MultiSelectEditor
    Inherits TextBoxEditor
    Protected Overrides Sub ResolveValueBinding(ByVal propertyItem As PropertyItem)
        MyBase.ResolveValueBinding(propertyItem)
        ' Assumes the property's value is a MultiSelectValue; DirectCast throws otherwise.
        Editor.ToolTip = DirectCast(propertyItem.Value, MultiSelectValue).ToolTip
        DirectCast(Editor, System.Windows.Controls.Primitives.TextBoxBase).IsReadOnly = propertyItem.IsReadOnly
    End Sub

    Protected Overrides Sub SetValueDependencyProperty()
        ValueProperty = System.Windows.Controls.TextBox.TextProperty
    End Sub

End Class

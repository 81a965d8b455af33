' A property-grid type editor that asks for a drop-down editing style in every context it
' receives.
Option Explicit On
Option Strict On

Public Class CSocialEditor : Inherits System.Drawing.Design.UITypeEditor

    Public Overrides Function GetEditStyle(context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
        Return System.Drawing.Design.UITypeEditorEditStyle.DropDown
    End Function

End Class

''' <summary>
''' The form whose monitor and DPI the DPI helpers of modCommon measure.
''' </summary>
Public Class DpiReferenceForm
    Public ReadOnly Form As Form

    Public Sub New(ByVal oForm As Form)
        Me.Form = oForm
    End Sub
End Class

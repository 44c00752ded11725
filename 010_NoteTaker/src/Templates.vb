Imports Pronto

Partial Public Class Templates

	Public Sub New()
		' The base Form must exist before InitializeComponent adds controls to it.
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

	End Sub

End Class

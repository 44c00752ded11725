' Program entry point that passes all startup work to Loader.RunPronto.
Imports Pronto

Public Class Notetaker
	Public Shared Sub Main()
		Loader.RunPronto()
	End Sub
End Class

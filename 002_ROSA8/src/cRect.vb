Option Strict Off
Option Explicit On
''' <summary>
''' Left_Renamed holds the left edge. (Formerly the structure cROSAMain.Rect.)
''' </summary>
Public Class cRect
	Public Left_Renamed As Single
	Public Width As Single
	Public Top As Single
	Public Height As Single
End Class

''' <summary>
''' One player on the server. x, y and z are in 1/32-block units with z the height, as the bot
''' keeps them; team 0 means not joined to the tourney.
''' </summary>
Public Class player
    Public name As String
    Public pid As Integer
    Public x, y, z As Integer
    Public team As Integer
    Public kills, deaths, streak, constreak As Integer
    Public lastdeath As String = ""
    Public lastkill As String = ""
End Class

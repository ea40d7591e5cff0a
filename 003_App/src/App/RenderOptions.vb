Namespace App
''' <summary>
''' Only holds values and checks none of them, so any field never assigned stays 0, False or
''' Nothing.
''' </summary>
Friend Class RenderOptions

	Friend Retries As Integer	'纸张类型
	Friend IsEnabled As Boolean	'使用ADF
	Friend IsVisible As Boolean	'在用户界面或光标处印刷
	Friend IndentBefore As Integer	'X坐标
	Friend IndentAfter As Integer	'Y坐标
	Friend ClosesBlock As Boolean	'使用印章
	Friend ClosesAndOpensBlock As Boolean	'印刷页码
	Friend OpensBlock As Boolean	'排纸模式
	Friend Label As String	'页码设定
	Friend Priority As Integer	'偏移印刷
	Friend Offset As Integer	'精细度
	Friend Length As Integer	'原点补正模式

	Friend Scale As Double '计算的原点位置
	Friend Ratio As Double '计算的原点位置
	Friend Threshold As Double '计算的原点位置
	Friend Weight As Double '计算的原点位置
End Class
End Namespace

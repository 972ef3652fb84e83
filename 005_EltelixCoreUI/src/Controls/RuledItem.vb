' Draws text above a 3 px ruled underline. The underline is a tinted band with a light top line
' and a dark bottom line, each fading horizontally. Both Measure and Render switch to anti-aliased
' text for the call and then restore the caller's hint.
Imports System.Drawing
Namespace Controls
	Public Class RuledItem
		Inherits ThreeDString
		Public Sub New(ByVal Text As String)
			MyBase.New(Text)
		End Sub

		Public Sub New(ByVal Value As String, ByVal ForeColor As System.Drawing.Color)
			MyBase.New(Value, ForeColor)
		End Sub

		Public Sub New(ByVal Value As String, ByVal Fnt As Drawing.Font)
			MyBase.New(Value, Fnt)
		End Sub

		Public Sub New(ByVal Value As String, ByVal Fnt As Drawing.Font, ByVal ForeColor As System.Drawing.Color)
			MyBase.New(Value, Fnt, ForeColor)
		End Sub

		''' <summary>
		''' Measures with the same anti-alias hint that Render uses, so the sizes agree. The extra 6
		''' px of height leaves room for Render's 3 px offset and the underline band.
		''' </summary>
		Public Overloads Overrides Function Measure(ByVal Container As Object, ByVal Params As OwnerDrawParameters) As System.Drawing.SizeF
			Dim m As System.Drawing.Text.TextRenderingHint = Params.Graphics.TextRenderingHint
			Params.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias

			Measure = MyBase.Measure(Params.Graphics, Params)
			Params.Graphics.TextRenderingHint = m
			Measure.Height += 6
		End Function
		Public Overrides Function Render(ByVal Container As System.Object, ByVal Params As OwnerDrawParameters) As Boolean
			Dim m As System.Drawing.Text.TextRenderingHint = Params.Graphics.TextRenderingHint
			Params.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias

			' The text and band move 3 px right and down inside the bounds.
			Dim r As Rectangle = Params.Bounds
			r.Y += 3
			r.Height -= 3
			r.X += 3
			r.Width -= 3

			' Nothing is drawn when the inset leaves no area, but the caller's hint is still
			' restored.
			If r.Width > 0 AndAlso r.Height > 0 Then
				Dim br As Drawing2D.LinearGradientBrush
				With r
					' TileFlipX mirrors the gradient past the brush rectangle instead of cutting
					' it off.
					br = New Drawing2D.LinearGradientBrush(r, DrawingResources.DrawHelpers.BlendColors(SystemColors.Control, Color.BlueViolet, 127), Color.Transparent, Drawing2D.LinearGradientMode.Horizontal)
					br.WrapMode = Drawing2D.WrapMode.TileFlipX
					Params.Graphics.FillRectangle(br, New Rectangle(r.Left, r.Bottom - 3, r.Width, 3))
					br.Dispose()

					br = New Drawing2D.LinearGradientBrush(r, Color.FromArgb(127, Color.White), Color.Transparent, Drawing2D.LinearGradientMode.Horizontal)
					br.WrapMode = Drawing2D.WrapMode.TileFlipX
					Params.Graphics.FillRectangle(br, New Rectangle(r.Left, r.Bottom - 3, r.Width, 1))
					br.Dispose()

					br = New Drawing2D.LinearGradientBrush(r, Color.FromArgb(127, Color.Black), Color.Transparent, Drawing2D.LinearGradientMode.Horizontal)
					br.WrapMode = Drawing2D.WrapMode.TileFlipX
					Params.Graphics.FillRectangle(br, New Rectangle(r.Left, r.Bottom - 1, r.Width, 1))
					br.Dispose()
				End With

				' The base class draws the text into the inset rectangle, above the band.
				Params.Bounds = r
				MyBase.Render(Container, Params)
			End If
			Params.Graphics.TextRenderingHint = m
			Return True
		End Function
	End Class
End Namespace

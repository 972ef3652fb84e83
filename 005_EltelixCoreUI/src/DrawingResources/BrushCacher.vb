' Caches GDI+ solid brushes and pens keyed by Color, so repeated paint calls reuse the same
' objects instead of creating new ones. Fancy-colour overloads first resolve the enum through a
' memo table, optionally replace its alpha, and then share the colour-keyed path. The Graphics
' overloads first map the colour to the device's nearest one. Brushes and pens count toward one
' shared limit. Once that limit is passed, Reset disposes and clears everything before the next
' entry is added.
Imports System.Drawing
Imports System.Drawing.Drawing2D

Namespace DrawingResources

	Public Class BrushCacher
		Implements IDisposable

		Private mBrushes As Hashtable
		Private mPens As Hashtable
		Private mFancyColors As Hashtable

		''' <summary>
		''' The limit is checked before each add, so the caches can hold up to 31 combined entries.
		''' The 32nd new colour finds 31 &gt; 30, resets, and starts over with 1.
		''' </summary>
		Private Const MAXCACHE As Integer = 30

		Public Sub New()
			mBrushes = New Hashtable
			mFancyColors = New Hashtable
			mPens = New Hashtable
		End Sub

		''' <summary>
		''' Memoises DrawHelpers.GetFancyColor so that each enum value is calculated only once
		''' between resets.
		''' </summary>
		Private Function ColorKey(ByVal FancyColor As DrawHelpers.BBFancyColors) As Color
			'check our fancy color hash to see if we already know what this color goes to
			If mFancyColors.ContainsKey(FancyColor) Then
				Return CType(mFancyColors(FancyColor), Color)
			Else
				'calculate what it should be!
				Dim newColor As Color = DrawHelpers.GetFancyColor(FancyColor)
				mFancyColors.Add(FancyColor, newColor)
				Return newColor
			End If
		End Function

		Private Function ColorKey(ByVal FancyColor As DrawHelpers.BBFancyColors, ByVal Alpha As Integer) As Color
			' Color.FromArgb(alpha, base) keeps the RGB of the fancy colour and replaces only its
			' alpha, so each alpha level becomes a separate cache key.
			Return Color.FromArgb(Alpha, ColorKey(FancyColor))
		End Function

		Public Function GetSolidBrush(ByVal Color As Color) As Brush
			If mBrushes.ContainsKey(Color) Then
				Return CType(mBrushes(Color), Brush)
			Else
				Dim b As New SolidBrush(Color)
				' A reset here disposes every brush and pen handed out earlier, so callers should
				' use the returned objects right away and not keep them.
				If mBrushes.Count + mPens.Count > MAXCACHE Then Reset()
				mBrushes.Add(Color, b)
				Return b
			End If
		End Function

		Public Function GetSolidBrush(ByVal FancyColor As DrawHelpers.BBFancyColors) As Brush
			Return GetSolidBrush(ColorKey(FancyColor))
		End Function

		Public Function GetSolidBrush(ByVal FancyColor As DrawHelpers.BBFancyColors, ByVal Alpha As Integer) As Brush
			Return GetSolidBrush(ColorKey(FancyColor, Alpha))
		End Function

		Public Function GetSolidBrush(ByVal gr As Graphics, ByVal Color As Color) As Brush
			' The nearest colour the device can show is used as the key, so several requested
			' colours may share one entry (not under Mono, whose GetNearestColor answers transparent black).
			Return GetSolidBrush(If(Type.GetType("Mono.Runtime") Is Nothing, gr.GetNearestColor(Color), Color))
		End Function

		Public Function GetSolidBrush(ByVal gr As Graphics, ByVal FancyColor As DrawHelpers.BBFancyColors) As Brush
			Return GetSolidBrush(gr, ColorKey(FancyColor))
		End Function

		Public Function GetSolidBrush(ByVal gr As Graphics, ByVal FancyColor As DrawHelpers.BBFancyColors, ByVal Alpha As Integer) As Brush
			Return GetSolidBrush(gr, ColorKey(FancyColor, Alpha))
		End Function

		Public Function GetPen(ByVal Color As Color) As Pen
			If mPens.ContainsKey(Color) Then
				Return CType(mPens(Color), Pen)
			Else
				Dim p As New Pen(Color)
				' Pens share the brushes' combined count, so a new pen can also dispose the cached
				' brushes.
				If mBrushes.Count + mPens.Count > MAXCACHE Then Reset()
				mPens.Add(Color, p)
				Return p
			End If
		End Function

		Public Function GetPen(ByVal FancyColor As DrawHelpers.BBFancyColors) As Pen
			Return GetPen(ColorKey(FancyColor))
		End Function

		Public Function GetPen(ByVal FancyColor As DrawHelpers.BBFancyColors, ByVal Alpha As Integer) As Pen
			Return GetPen(ColorKey(FancyColor, Alpha))
		End Function

		Public Function GetPen(ByVal gr As Graphics, ByVal Color As Color) As Pen
			' The same nearest-colour mapping and Mono exception apply here as in the Graphics
			' brush overload.
			Return GetPen(If(Type.GetType("Mono.Runtime") Is Nothing, gr.GetNearestColor(Color), Color))
		End Function

		Public Function GetPen(ByVal gr As Graphics, ByVal FancyColor As DrawHelpers.BBFancyColors) As Pen
			Return GetPen(gr, ColorKey(FancyColor))
		End Function

		Public Function GetPen(ByVal gr As Graphics, ByVal FancyColor As DrawHelpers.BBFancyColors, ByVal Alpha As Integer) As Pen
			Return GetPen(gr, ColorKey(FancyColor, Alpha))
		End Function

		#Region " IDisposable Support "

		''' <summary>
		''' Disposes every cached brush and pen and then empties all three tables, including the
		''' fancy-colour memo. The Finally block clears the tables even if a Dispose call throws
		''' partway through.
		''' </summary>
		Public Sub Reset()
			Dim dict As DictionaryEntry
			Try
				'clean up exising brushes
				If Not mBrushes Is Nothing Then
					Dim enumerator As System.Collections.IDictionaryEnumerator
					enumerator = mBrushes.GetEnumerator()
					While enumerator.MoveNext
						dict = enumerator.Current
						If Not dict.Value Is Nothing Then
							CType(dict.Value, Brush).Dispose()
						End If
					End While
				End If

				If Not mPens Is Nothing Then
					Dim enumerator As System.Collections.IDictionaryEnumerator
					enumerator = mPens.GetEnumerator()
					While enumerator.MoveNext
						dict = enumerator.Current
						If Not dict.Value Is Nothing Then
							CType(dict.Value, Pen).Dispose()
						End If
					End While
				End If

			Catch
				'oh well.  We tried.
			Finally
				If Not mBrushes Is Nothing Then mBrushes.Clear()
				If Not mPens Is Nothing Then mPens.Clear()
				If Not mFancyColors Is Nothing Then mFancyColors.Clear()
			End Try
		End Sub


		''' <summary>
		''' After Reset, the tables are set to Nothing, so any later Get call fails on the missing
		''' Hashtable; the instance cannot be reused.
		''' </summary>
		Public Sub Dispose() Implements IDisposable.Dispose
			Reset()
			'destroy brushes list
			mBrushes = Nothing

			'destroy pens list
			mPens = Nothing

			'destroy fancy color list
			mFancyColors = Nothing

		End Sub

		#End Region

	End Class

End Namespace

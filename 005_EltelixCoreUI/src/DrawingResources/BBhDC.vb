' Lets GDI text calls draw onto a GDI+ Graphics by borrowing its device context. getDC takes the
' HDC on first use and caches it in mDC until releaseDC. While taking it, getDC saves the DC
' state, copies the Graphics clip region onto it and shifts the window origin by the Graphics
' translation. SetFont and SetForeColor reach the DC only through getDC, so they act only once a
' handle exists. releaseDC clears the font, restores the saved state and returns the HDC; Dispose
' calls it.
Option Strict On
Option Explicit On 

Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Namespace DrawingResources
	Public Class BBhDC : Implements IDisposable

		Private Structure API_POINT_STRUCT
			Public x As Integer
			Public y As Integer
		End Structure

		Private mGR As Graphics
		Private mDC As IntPtr
		Private mSaveDC As IntPtr
		Private mUseClip As Boolean
		Private mFont As System.Drawing.Font
		Private mhOldFont As IntPtr
		Private mhFont As IntPtr

		''' <summary>
		''' Runs point (0,0) through the world transform, so a translation of (10,20) returns
		''' (10,20); when gr is Nothing the function ends without a Return and yields an empty
		''' Point.
		''' </summary>
		Public Shared Function GetGROrigin(ByVal gr As Graphics) As Point
			If Not gr Is Nothing Then
				Dim ptaClient(0) As Point
				ptaClient(0) = New Point(0, 0)
				' The world transform itself (paint graphics are in pixels): Mono's libgdiplus lacks Graphics.TransformPoints.
				Using m As Matrix = gr.Transform
					m.TransformPoints(ptaClient)
				End Using
				Return ptaClient(0)
			End If
		End Function

		Public Sub New(ByVal Gr As Graphics, ByVal UseClip As Boolean)
			Me.New(Gr)
			mUseClip = UseClip
		End Sub
		''' <summary>
		''' Clipping is on by default; all handle fields start at zero, which getDC and releaseDC
		''' read as "not acquired".
		''' </summary>
		Public Sub New(ByVal gr As Graphics)
			mGR = gr
			mhFont = IntPtr.Zero
			mhOldFont = IntPtr.Zero
			mDC = IntPtr.Zero
			mSaveDC = IntPtr.Zero
			mUseClip = True
		End Sub

		< _
		DllImport("gdi32", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True) _
		> _
		Private Shared Function SaveDC( _
			ByVal hdc As IntPtr) As IntPtr
		End Function

		< _
		DllImport("gdi32", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True) _
		> _
		Private Shared Function RestoreDC( _
			ByVal hdc As IntPtr, _
			ByVal nSavedDC As IntPtr) As Integer
		End Function

		< _
		DllImport("gdi32", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True) _
		> _
		Private Shared Function DeleteObject( _
			ByVal hObject As IntPtr) As IntPtr
		End Function

		< _
			DllImport("gdi32", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True) _
		> _
		Private Shared Function SelectObject( _
			ByVal hdc As IntPtr, _
			ByVal hObject As IntPtr) As IntPtr
		End Function

		< _
			DllImport("gdi32", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True) _
		> _
		Private Shared Function SetBkMode( _
			ByVal hDC As IntPtr, _
			ByVal nBkMode As Integer) As Integer

		End Function

		< _
			DllImport("gdi32", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True) _
		> _
		Private Shared Function SetTextColor( _
			ByVal hDC As IntPtr, _
			ByVal crColor As Integer) As Integer
		End Function

		< _
			DllImport("gdi32", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True) _
		> _
		Private Shared Function SetWindowOrgEx( _
			ByVal hDC As IntPtr, _
			ByVal nX As Integer, ByVal nY As Integer, _
			ByRef lpPoint As API_POINT_STRUCT) As Integer

		End Function

		< _
			DllImport("gdi32", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True) _
		> _
		Private Shared Function SelectClipRgn( _
			ByVal hdc As IntPtr, _
			ByVal hRgn As IntPtr _
		) As Integer
		End Function

		< _
			DllImport("gdi32", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True) _
		> _
		Private Shared Function OffsetRgn( _
			ByVal hRgn As IntPtr, _
			ByVal x As Integer, _
			ByVal y As Integer _
		) As Integer
		End Function

		''' <summary>
		''' Fonts are compared by reference, so passing the current instance again does nothing.
		''' Passing Nothing clears the current font.
		''' </summary>
		Public Sub SetFont(ByVal oFont As Font)
			If oFont Is mFont = False Then
				'DO NOT set the font till the dc is obtained.
				If getDC.Equals(IntPtr.Zero) = False Then
					'ok to kill the font... DC needs to be created first
					Call internalSetFont(oFont)
				End If
			End If
		End Sub 'SetFont
		''' <summary>
		''' The previous font is selected back before its handle is deleted, because a GDI object
		''' still selected into a DC should not be deleted. A clone is kept, so the caller may
		''' dispose its own Font.
		''' </summary>
		Private Sub internalSetFont(ByVal oFont As Font)
			If mhOldFont.Equals(IntPtr.Zero) = False Then
				Call SelectObject(mDC, mhOldFont)
			End If
			mhOldFont = IntPtr.Zero
			If mhFont.Equals(IntPtr.Zero) = False Then
				Call DeleteObject(mhFont)
				mhFont = IntPtr.Zero
			End If
			If mFont Is Nothing = False Then
				mFont.Dispose()
				mFont = Nothing
			End If
			If oFont Is Nothing = False Then
				mFont = CType(oFont.Clone, Font)
				mhFont = mFont.ToHfont
				If mhFont.Equals(IntPtr.Zero) = False Then
					mhOldFont = SelectObject(mDC, mhFont)
				End If
			End If

		End Sub 'internalSetFont

		Public Sub SetForeColor(ByVal clr As Color)
			If clr.IsEmpty Then
			Else
				If getDC.Equals(IntPtr.Zero) = False Then
					' Mode 1 is the GDI transparent background, so text does not paint a box
					' behind itself.
					SetBkMode(getDC, 1)
					SetTextColor(getDC, ColorTranslator.ToWin32(clr))
				End If
			End If
		End Sub 'SetForeColor

		''' <summary>
		''' Repeat calls return the cached handle unchanged; only the first call after a release
		''' does the setup below.
		''' </summary>
		Public Function getDC() As IntPtr
			Dim p As Point
			Dim uPoint As API_POINT_STRUCT
			Dim hRgn As IntPtr
			If mDC.Equals(IntPtr.Zero) = True Then
				p = GetGROrigin(mGR)
				hRgn = IntPtr.Zero
				If mUseClip Then
					' The clip region is read before GetHdc, because the Graphics cannot be used
					' while its HDC is held.
					Using clipRgn As Region = mGR.Clip
						If clipRgn Is Nothing = False Then
							hRgn = clipRgn.GetHrgn(mGR)
						End If
					End Using
				End If
				mDC = mGR.GetHdc

				' The saved state lets releaseDC undo the clip, window origin, background mode and
				' text colour set here.
				mSaveDC = SaveDC(mDC)

				Try
					If mUseClip AndAlso hRgn.Equals(IntPtr.Zero) = False Then
						Call SelectClipRgn(mDC, hRgn)

					End If
				Catch ex As Exception

				End Try

				' SelectClipRgn copies the region into the DC, so the region handle can be deleted
				' at once.
				If hRgn.Equals(IntPtr.Zero) = False Then
					Call DeleteObject(hRgn)
				End If
				If p.IsEmpty = False Then
					' Negating the origin makes logical (0,0) land on device point p: for
					' p=(10,20) the origin becomes (-10,-20), so text drawn at (0,0) appears at
					' (10,20).
					Call SetWindowOrgEx(mDC, -p.X, -p.Y, uPoint)
				End If
			End If
			Return mDC
		End Function


		''' <summary>
		''' The font is cleared while the DC is still held, then the DC state is restored, and only
		''' then is the HDC returned to the Graphics.
		''' </summary>
		Public Sub releaseDC()
			If mDC.Equals(IntPtr.Zero) = False Then
				Call SetFont(Nothing)
				If mSaveDC.Equals(IntPtr.Zero) = False Then
					RestoreDC(mDC, mSaveDC)
				End If
				Call mGR.ReleaseHdc(mDC)
				mSaveDC = IntPtr.Zero
				mDC = IntPtr.Zero
			End If
		End Sub 'releaseDC

		''' <summary>
		''' Drops the Graphics reference; after this, getDC must not be called.
		''' </summary>
		Public Sub Dispose() Implements System.IDisposable.Dispose
			Call releaseDC()
			mGR = Nothing
		End Sub

	End Class
End Namespace

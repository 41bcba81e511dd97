Imports WeldeMex.Aceit.Util.Functions
Imports WeldeMex.Aceit.Util.Drawing

Namespace Forms

	''' <summary>
	''' Represents an "LED" colored light indicator on a Form or PictureBox.
	''' </summary>
	Public Class Led
		Implements IDisposable

		Private mControl As Control
		Private mColor As LedColorEnum
		Private mIsOn As Boolean
		Private mOnPicture As Object
		Private mOffPicture As Object

		Private mIsDisposed As Boolean

		' Private fields to support blinking LED.
		Private mBlinkOnTimer As New Threading.Timer(AddressOf BlinkOn, Nothing, -1, -1)
		''' <summary>
		''' Both timers are created with due time and period -1, so neither fires until Blink calls
		''' Change.
		''' </summary>
		Private mBlinkOffTimer As New Threading.Timer(AddressOf BlinkOff, Nothing, -1, -1)
		Private mBlinkDuration As Integer
		Private mBlinkPeriod As Integer
		Private mBlinkCount As Integer

		''' <summary>
		''' Returns an <see cref="Icon">Icon</see> for the specified <see cref="LedColorEnum">color</see> and direction (On or Off).
		''' </summary>
		Public Shared Function GetIcon(ByVal color As LedColorEnum, ByVal isOn As Boolean) As Icon

			' Values not named in LedColorEnum are rejected here, because ToString on such a value
			' would give a number instead of a name in the key.
			If Not System.Enum.IsDefined(GetType(LedColorEnum), color) Then
				Throw New ArgumentOutOfRangeException("color")
			End If

			' A member named X yields the key "XLedOn" or "XLedOff".
			Dim key As String = String.Format("{0}Led{1}", color.ToString(), IIf(isOn, "On", "Off"))

			Dim value As Icon = Icons.LoadIcon(16, key)

			Return value

		End Function

		Public Sub New(ByVal control As Form, ByVal color As LedColorEnum, ByVal isOn As Boolean)
			Me.New(CType(control, Control), color, isOn)
		End Sub

		Public Sub New(ByVal control As PictureBox, ByVal color As LedColorEnum, ByVal isOn As Boolean)
			Me.New(CType(control, Control), color, isOn)
		End Sub

		Private Sub New(ByVal control As Control, ByVal ledColor As LedColorEnum, ByVal initiallyOn As Boolean)

			If control Is Nothing Then Throw New ArgumentNullException("control")

			mControl = control
			mColor = ledColor
			Dim onImage As Icon = LED.GetIcon(mColor, True)
			Dim offImage As Icon = LED.GetIcon(mColor, False)

			' Both pictures are built once here, so each toggle only swaps a reference. Dispose
			' releases them.
			If TypeOf mControl Is PictureBox Then
				mOnPicture = Convert.ToImage(onImage, True)
				mOffPicture = Convert.ToImage(offImage, True)
			ElseIf TypeOf mControl Is Form Then
				mOnPicture = onImage
				mOffPicture = offImage
			Else
				Throw New ArgumentException("control type not supported", "control")
			End If

			' Going through the property makes the control show the initial state at once.
			Me.IsOn = initiallyOn

		End Sub

		''' <summary>
		''' Returns the current <see cref="LedColorEnum">color</see> of this <see cref="Led"></see>.
		''' </summary>
		Public ReadOnly Property Color() As LedColorEnum
			Get
				If mIsDisposed Then Throw New ObjectDisposedException(TypeName(Me))
				Color = mColor
			End Get
		End Property

		''' <summary>
		''' Gets or sets an indicator whether this <see cref="Led">Led</see> is currently on (lit) or off (not lit).
		''' </summary>
		Public Property IsOn() As Boolean
			Get
				If mIsDisposed Then Throw New ObjectDisposedException(TypeName(Me))
				IsOn = mIsOn
			End Get
			Set(ByVal value As Boolean)

				If mIsDisposed Then Throw New ObjectDisposedException(TypeName(Me))

				' get the appropriate picture
				mIsOn = value
				' IIf evaluates both arguments, which is harmless here because both are plain
				' fields.
				Dim picture As Object = IIf(mIsOn, mOnPicture, mOffPicture)

				If TypeOf mControl Is PictureBox Then
					If mControl.InvokeRequired Then
						mControl.BeginInvoke(New Action(Of Object)(AddressOf SetPictureBoxImage), picture)
					Else
						CType(mControl, PictureBox).Image = picture
					End If
				ElseIf TypeOf mControl Is Form Then
				End If

			End Set

		End Property

		''' <summary>
		''' Makes the <see cref="Led">Led</see> blink once for the specified duration.
		''' </summary>
		''' <param name="duration">The number of milliseconds for which this instance should blink.</param>
		Public Sub Blink(ByVal duration As Integer)
			Blink(duration, -1, 1)
		End Sub

		''' <summary>
		''' Makes this <see cref="Led">Led</see> blink with the specified period and number of repetitions.
		''' </summary>
		''' <param name="duration">The number of milliseconds for which this instance should blink each time.</param>
		''' <param name="period">The period, in milliseconds, between blink events.</param>
		''' <param name="count">The number of times this instance should blink; or a negative number if it should blink indefinitely.</param>
		Public Sub Blink(ByVal duration As Integer, ByVal period As Integer, ByVal count As Integer)

			If mIsDisposed Then Throw New ObjectDisposedException(TypeName(Me))

			mBlinkDuration = duration
			mBlinkPeriod = period
			mBlinkCount = count

			' Due time 0 lights the first blink at once, and the period repeats BlinkOn. For
			' example, Blink(200, 1000, 3) lights at 0, 1000 and 2000 ms for 200 ms each, and the
			' fourth tick stops the timer. With period -1 BlinkOn fires only once.
			mBlinkOnTimer.Change(0, period)

		End Sub

		Public Sub Dispose() Implements IDisposable.Dispose
			Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub

		Protected Overridable Sub Dispose(ByVal disposing As Boolean)
			' With disposing False nothing is released.
			If Not disposing Then Exit Sub

			' Members check this flag and throw ObjectDisposedException.
			mIsDisposed = True

			If TypeOf mControl Is PictureBox Then
				Dim pictureBox As PictureBox = CType(mControl, PictureBox)
				If pictureBox.Image Is mOnPicture OrElse pictureBox.Image Is mOffPicture Then pictureBox.Image = Nothing
			End If

			If TypeOf mOnPicture Is IDisposable Then
				CType(mOnPicture, IDisposable).Dispose()
				mOnPicture = Nothing
			End If

			If TypeOf mOffPicture Is IDisposable Then
				CType(mOffPicture, IDisposable).Dispose()
				mOffPicture = Nothing
			End If

			If mBlinkOnTimer IsNot Nothing Then
				mBlinkOnTimer.Dispose()
				mBlinkOnTimer = Nothing
			End If

			If mBlinkOffTimer IsNot Nothing Then
				mBlinkOffTimer.Dispose()
				mBlinkOffTimer = Nothing
			End If
		End Sub

		Private Sub SetPictureBoxImage(ByVal picture As Object)
			If mIsDisposed Then Return
			CType(mControl, PictureBox).Image = CType(picture, Image)
		End Sub

		Private Sub BlinkOn(ByVal o As Object)

			' A timer callback already queued can still run after Dispose, so it returns here
			' before touching released pictures.
			If mIsDisposed Then Return

			' A count of 0 stops the repeating timer. A negative count is never decremented, so
			' blinking repeats until Dispose.
			If mBlinkCount = 0 Then
				mBlinkOnTimer.Change(Threading.Timeout.Infinite, Threading.Timeout.Infinite)
				Exit Sub

			ElseIf mBlinkCount > 0 Then
				mBlinkCount -= 1
			End If

			IsOn = True

			' This is a one-shot timer that turns the light off after the duration.
			mBlinkOffTimer.Change(mBlinkDuration, Threading.Timeout.Infinite)

		End Sub

		Private Sub BlinkOff(ByVal o As Object)

			If mIsDisposed Then Return

			IsOn = False

		End Sub

	End Class

End Namespace

' Presents the values of an enum type E, or Integer, as a dropdown, a group of radio buttons or a
' group of check boxes, and converts between those controls and a value of E. The constructor
' fixes the display style and loads the value list. Render later builds the controls from that
' list and tags each item control with its value. Value then reads or writes the selection through
' those tags or through the combo box. Before Render no controls exist, so Value and the per-item
' Enabled have nothing to act on, and every user selection runs OnValueSelected and then
' ViewChange.
Option Compare Text

#Region " Imports "

Imports Strings = WeldeMex.Aceit.Util.Forms.Strings
Imports System.Windows.Forms

#End Region ' Imports

#Region " EnumView "

Namespace Forms.Views

  Partial Public Class EnumView(Of E) : Inherits View

#Region " Class Members "

    ''' <summary>
    ''' Chooses the caption handed to the base View. Container mode or any dropdown gets the text
    ''' itself. Composite radio or check box views get an empty string, because Render then draws
    ''' mCaption as its own label. Any other mode gets Nothing.
    ''' </summary>
    Private Shared Function GetCaption( _
      ByVal text As String, _
      ByVal mode As ModeEnum, _
      ByVal displayAs As DisplayAsEnum) As String

      If mode = ModeEnum.Container OrElse displayAs = DisplayAsEnum.Dropdown Then
        Return text
      Else
        If mode = ModeEnum.Composite Then
          Return String.Empty
        Else
          Return Nothing
        End If
      End If

    End Function


#End Region ' Class Members

#Region " Enums "

    Enum DisplayAsEnum
      Dropdown
      RadioButtons
      CheckBoxes
    End Enum

#End Region ' Enums

#Region " Class Members "

    ''' <summary>
    ''' Kept apart from the base caption because GetCaption may replace that with empty or Nothing,
    ''' while Composite rendering still needs the real text for its label.
    ''' </summary>
    Private mCaption As String

    Private mDisplayAs As DisplayAsEnum
    Private mTextDelegate As Strings.StringConversionDelegate
    Private mHorizontal As Boolean

    Private mMode As ModeEnum = ModeEnum.Container

    ''' <summary>
    ''' Values shown, in display order: Render builds one item control per entry and GetMinimumSize
    ''' measures each one. For an Integer E the list stays empty unless a zero value is forced in.
    ''' </summary>
    Private mValues As New Generic.List(Of E)

    ''' <summary>
    ''' When not Nothing, this text is shown for the zero value whenever no other text is found, and
    ''' it also makes the constructor add zero to mValues.
    ''' </summary>
    Private mZeroValueText As String

    Private mEnumCombo As EnumeratedComboBox(Of E)
    ''' <summary>
    ''' One RadioButton or CheckBox per entry of mValues at the same index, each Tag holding its
    ''' value; Nothing until a non-dropdown Render.
    ''' </summary>
    Private mItemControls As Control()

#End Region ' Class Members

#Region " Constructor "

    ''' <summary>
    ''' Creates a new dropdown enum view...
    ''' </summary>
    ''' <param name="caption"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal caption As String)
      Me.New(caption, Nothing, DisplayAsEnum.Dropdown, TriState.Default, ModeEnum.Container)
    End Sub


    Public Sub New(ByVal caption As String, ByVal displayAs As DisplayAsEnum)
      Me.New(caption, Nothing, displayAs, TriState.Default, ModeEnum.Container)
    End Sub

    Public Sub New(ByVal caption As String, ByVal textDelegate As Strings.StringConversionDelegate)
      Me.New(caption, textDelegate, DisplayAsEnum.Dropdown, TriState.Default, ModeEnum.Container)
    End Sub

    Public Sub New(ByVal caption As String, ByVal textDelegate As Strings.StringConversionDelegate, ByVal displayAs As DisplayAsEnum)
      Me.New(caption, textDelegate, displayAs, TriState.Default, ModeEnum.Container)
    End Sub

    Public Sub New(ByVal caption As String, ByVal textDelegate As Strings.StringConversionDelegate, ByVal displayAs As DisplayAsEnum, ByVal horizontal As TriState)
      Me.New(caption, textDelegate, displayAs, horizontal, ModeEnum.Container)
    End Sub

    Public Sub New(ByVal caption As String, ByVal textDelegate As Strings.StringConversionDelegate, ByVal displayAs As DisplayAsEnum, ByVal horizontal As TriState, mode As ModeEnum)
      Me.New(caption, textDelegate, displayAs, horizontal, mode, False, Nothing)
    End Sub

    Public Sub New(ByVal caption As String, ByVal textDelegate As Strings.StringConversionDelegate, ByVal displayAs As DisplayAsEnum, ByVal horizontal As TriState, mode As ModeEnum, forceZeroValue As Boolean, zeroValueText As String)
      MyBase.New(EnumView(Of E).GetCaption(caption, mode, displayAs))

      ' Only enum types and Integer pass; any other E throws NotSupportedException after the base
      ' constructor has already run.
      If GetType(E).IsEnum OrElse GetType(E) Is GetType(Integer) Then
        Me.mCaption = caption
        Me.mTextDelegate = textDelegate
        Me.mDisplayAs = displayAs
        Me.mMode = mode
        Me.mHorizontal = Convert.ToBoolean(horizontal, Me.mDisplayAs = DisplayAsEnum.RadioButtons)

        Me.mZeroValueText = zeroValueText

        'Load the values from the enum...
        If GetType(E).IsEnum Then
          ' Enum.GetValues returns the members sorted by their underlying values, so the items
          ' appear in that order rather than in declaration order.
          Me.mValues = New Generic.List(Of E)(CType(System.Enum.GetValues(GetType(E)), E()))
        End If

        ' Zero goes to the front when forced or when zeroValueText is given, but only if it is not
        ' already a member. For example, an enum of 1, 2 and 4 with zeroValueText becomes 0, 1, 2,
        ' 4.
        If (forceZeroValue OrElse Me.mZeroValueText IsNot Nothing) AndAlso Not Me.mValues.Contains(Me.ToEnum(0)) Then
          Me.mValues.Insert(0, Me.ToEnum(0))
        End If

      Else
        Throw New NotSupportedException("This view is only supported for enum types")
      End If

    End Sub

#End Region ' Constructor

#Region " Properties "

    ''' <summary>
    ''' Reads the selection from whichever controls Render created. Radio buttons yield the first
    ''' checked button's tag, or zero when none is checked. Check boxes OR together the tags of all
    ''' checked boxes, so boxes tagged 1 and 4 give 5.
    ''' </summary>
    Public Property Value() As E
      Get
        If Me.mDisplayAs = DisplayAsEnum.Dropdown AndAlso Me.mEnumCombo IsNot Nothing Then
          Return Me.mEnumCombo.Item
        Else
          If Me.mItemControls IsNot Nothing Then
            Dim val As Integer = Nothing
            For Each ctrl As Control In Me.mItemControls
              If TypeOf ctrl Is RadioButton AndAlso CType(ctrl, RadioButton).Checked Then
                Return Me.ToEnum(ctrl.Tag)
              ElseIf TypeOf ctrl Is CheckBox AndAlso CType(ctrl, CheckBox).Checked Then
                val = val Or Me.ToInteger(ctrl.Tag)
              End If
            Next
            Return Me.ToEnum(val)
          End If
        End If
      End Get
      Set(ByVal value As E)
        If Me.mDisplayAs = DisplayAsEnum.Dropdown AndAlso Me.mEnumCombo IsNot Nothing Then
          Me.mEnumCombo.Item = value
        Else
          ' For radio buttons, the button looked up for value is checked and every other button is
          ' cleared.
          If Me.mDisplayAs = DisplayAsEnum.RadioButtons Then
            If Me.mItemControls IsNot Nothing Then
              Dim selectedButton As RadioButton = Me.GetItemControl(Of RadioButton)(value)
              For Each ctrl As Control In Me.mItemControls
                If TypeOf ctrl Is RadioButton Then
                  CType(ctrl, RadioButton).Checked = ctrl Is selectedButton
                End If
              Next
            End If
          ElseIf Me.mDisplayAs = DisplayAsEnum.CheckBoxes AndAlso Me.mItemControls IsNot Nothing Then
            Dim val = Me.ToInteger(value)
            For Each ctrl As Control In Me.mItemControls
              If TypeOf ctrl Is CheckBox Then
                ' A box is checked when all of its bits are in the value. A value of 5 checks the
                ' boxes tagged 1 and 4, and also one tagged 5.
                Dim tagVal As Integer = Me.ToInteger(ctrl.Tag)
                CType(ctrl, CheckBox).Checked = tagVal <> 0 AndAlso (tagVal And val) = tagVal
              End If
            Next
          End If
        End If
      End Set
    End Property

    ''' <summary>
    ''' Also enables or disables the host container, which is why Render reassigns this once the
    ''' controls exist.
    ''' </summary>
    Public Overrides Property Enabled() As Boolean
      Get
        Return MyBase.Enabled
      End Get
      Set(ByVal value As Boolean)
        MyBase.Enabled = value
        If Me.Container IsNot Nothing Then
          Me.Container.Enabled = value
        End If
      End Set
    End Property

    ''' <summary>
    ''' Enables or disables the single control looked up for item. When the lookup yields Nothing,
    ''' the setter does nothing and the getter returns False.
    ''' </summary>
    Public Overridable Overloads Property Enabled(ByVal item As E) As Boolean
      Get
        Dim ctrl As Control = Me.GetItemControl(Of Control)(item)
        If ctrl IsNot Nothing Then
          Return ctrl.Enabled
        End If
      End Get
      Set(ByVal value As Boolean)
        Dim ctrl As Control = Me.GetItemControl(Of Control)(item)
        If ctrl IsNot Nothing Then
          ctrl.Enabled = value
        End If
      End Set
    End Property

#End Region ' Properties

#Region " Public Methods "


    ''' <summary>
    ''' A dropdown needs half the standard width and one combo box row. Otherwise each item counts
    ''' as 24 pixels high, plus 24 more in Composite mode for the caption label that Render adds.
    ''' </summary>
    Public Overrides Function GetMinimumSize() As System.Drawing.Size
      If Me.mDisplayAs = DisplayAsEnum.Dropdown Then
        Return New System.Drawing.Size(Me.StandardWidth \ 2, View.COMBOBOX_HEIGHT + View.DefaultBottomPadding)
      Else
        If Me.mHorizontal Then
          Dim totalWidth As Integer = Nothing
          For Each enumValue As E In Me.mValues
            ' Horizontal layout adds the widths, so three items measuring 60, 80 and 70 give 210.
            totalWidth += View.GetTextWidth(Nothing, Me.GetDisplayText(enumValue), 20)
          Next

          Dim bottomPadding As Integer = View.DefaultBottomPadding + Math.IIf(Me.mMode = ModeEnum.Composite, 24, 0)
          Dim buttonHeight As Integer = Nothing

          Select Case Me.mDisplayAs
            Case DisplayAsEnum.CheckBoxes
              buttonHeight = 24
            Case DisplayAsEnum.RadioButtons
              buttonHeight = 24
          End Select

          Return New System.Drawing.Size(totalWidth, buttonHeight + bottomPadding)

        Else
          'Vertical boundaries, take longest string time max value...
          Dim maxTextWidth As Integer = Nothing
          Dim itemCount As Integer = Nothing
          For Each enumValue As E In Me.mValues
            ' Vertical layout takes the widest item for the width and grows the height per item,
            ' so four items give 4 * 24 plus padding.
            maxTextWidth = System.Math.Max(maxTextWidth, View.GetTextWidth(Nothing, Me.GetDisplayText(enumValue), 20))
            itemCount += 1
          Next

          Dim bottomPadding As Integer = View.DefaultBottomPadding + Math.IIf(Me.mMode = ModeEnum.Composite, 24, 0)
          Dim buttonHeight As Integer = Nothing

          Select Case Me.mDisplayAs
            Case DisplayAsEnum.CheckBoxes
              buttonHeight = 24
            Case DisplayAsEnum.RadioButtons
              buttonHeight = 24
          End Select

          Return New System.Drawing.Size(maxTextWidth, itemCount * buttonHeight + bottomPadding)

        End If

      End If

    End Function

    Public Overrides Sub Render(ByVal container As IViewContainer)
      MyBase.Render(container)

      If Me.mDisplayAs = DisplayAsEnum.Dropdown Then

        ' GetDisplayText is handed to the combo box to supply the item text.
        Me.mEnumCombo = Me.CreateEnumeratedComboBox(Of E)(True, AddressOf Me.GetDisplayText)
        AddHandler Me.mEnumCombo.SelectedIndexChanged, AddressOf Me.OnValueSelected

      Else

        Dim nextRect As System.Drawing.Rectangle = Me.WorkingArea
        Dim nextTop As Integer = nextRect.Top
        Dim nextLeft As Integer = nextRect.Left
        ' Composite mode draws the caption as a label above the items and indents the items 16
        ' pixels under it.
        If Me.mMode = ModeEnum.Composite Then
          nextTop = Me.CreateLabel(Me.mCaption, nextTop).Bottom
          nextLeft += 16
        End If
        ' Sized to mValues; an empty list gives a zero-length array and no controls.
        ReDim Me.mItemControls(Me.mValues.Count - 1)

        For i As Integer = 0 To Me.mValues.Count - 1
          If Me.mDisplayAs = DisplayAsEnum.RadioButtons Then
            Dim radio As RadioButton = Me.CreateRadioButton(Me.GetDisplayText(Me.mValues(i)), nextTop, nextLeft)
            AddHandler radio.CheckedChanged, AddressOf Me.OnValueSelected
            Me.mItemControls(i) = radio
          ElseIf Me.mDisplayAs = DisplayAsEnum.CheckBoxes Then
            Dim itemCheckBox As CheckBox = Me.CreateCheckBox(Me.GetDisplayText(Me.mValues(i)), nextTop, nextLeft)
            AddHandler itemCheckBox.CheckedChanged, AddressOf Me.OnValueSelected
            Me.mItemControls(i) = itemCheckBox
          End If
          ' The tag carries the value so that Value can map the controls back to E.
          Me.mItemControls(i).Tag = Me.mValues(i)
          ' Each control starts where the previous one ended, going across or down.
          If Me.mHorizontal Then
            nextLeft = Me.mItemControls(i).Right
          Else
            nextTop = Me.mItemControls(i).Bottom
          End If
        Next

      End If

      ' Reapplies the current Enabled state now that the container holds the new controls.
      Me.Enabled = Me.Enabled
    End Sub

    ''' <summary>
    ''' Shared handler for the combo box and every item control. For radio buttons, CheckedChanged
    ''' fires on both the button being cleared and the one being checked, so one click runs this
    ''' twice. Errors are displayed rather than escaping the event.
    ''' </summary>
    Protected Sub OnValueSelected(ByVal sender As Object, ByVal args As EventArgs)
      Try

        Me.OnValueSelected()
        Me.ViewChange()

      Catch ex As Exception
        Exceptions.Exception.Display(ex)
      End Try

    End Sub

    ''' <summary>
    ''' Hook for subclasses, called before ViewChange on each selection.
    ''' </summary>
    Protected Overridable Sub OnValueSelected()
    End Sub

#End Region ' Public Methods

#Region " Private Methods "

    Private Function ToEnum(ByVal value As Object) As E
      Return CType(value, E)
    End Function

    Private Function ToEnum(ByVal value As Integer) As E
      Return CType(CObj(value), E)
    End Function

    Private Function ToInteger(ByVal value As Object) As Integer
      Return CInt(value)
    End Function

    Private Function ToInteger(ByVal value As E) As Integer
      Return CInt(CObj(value))
    End Function

    ''' <summary>
    ''' Uses the delegate's text when one is given, else the enum member name for defined values. An
    ''' unset text stays Nothing, which VB string comparison treats as empty. It then falls through
    ''' to mZeroValueText for zero and otherwise to an empty string, so an undefined value 3 shows
    ''' blank.
    ''' </summary>
    Private Function GetDisplayText(ByVal o As Object) As String

      Dim text As String
      If Me.mTextDelegate IsNot Nothing Then
        text = Me.mTextDelegate(o)
      ElseIf GetType(E).IsEnum AndAlso System.Enum.IsDefined(GetType(E), o) Then
        text = o.ToString
      End If

      If text <> String.Empty Then
        Return text
      ElseIf Me.mZeroValueText IsNot Nothing AndAlso Me.ToInteger(o) = 0 Then
        Return Me.mZeroValueText
      Else
        Return String.Empty
      End If

    End Function

#End Region

  End Class

End Namespace

#End Region ' EnumView

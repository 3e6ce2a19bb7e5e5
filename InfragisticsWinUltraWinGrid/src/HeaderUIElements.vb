' A header: its caption on the control color, framed in the cells' border style.
Friend MustInherit Class HeaderUIElementBase
	Inherits UIElement

	''' <summary>
	''' The band supplies both the border style and, through its layout's grid, the font the caption
	''' is drawn in.
	''' </summary>
	Private _band As UltraGridBand

	Protected Sub New(ByVal parent As UIElement, ByVal band As UltraGridBand)
		MyBase.New(parent)
		Me._band = band
	End Sub

	Protected MustOverride ReadOnly Property Caption As String

	''' <summary>
	''' Headers take the same resolved cell border style as the cells and row areas, so their frames
	''' look the same.
	''' </summary>
	Public Overrides ReadOnly Property BorderStyle As UIElementBorderStyle
		Get
			Return Me._band.BorderStyleCellResolved
		End Get
	End Property

	''' <summary>
	''' The colors are fixed system colors; requestedProps is not consulted and nothing comes from
	''' the band.
	''' </summary>
	Protected Overrides Sub InitAppearance(ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)
		appData.BackColor = SystemColors.Control
		appData.ForeColor = SystemColors.ControlText
		appData.BorderColor = SystemColors.ControlDark
	End Sub

	Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
		Dim r As Rectangle = Me.RectInsideBorders
		' Keeps the text 2 pixels from each side: a 50-pixel-wide inner rect leaves 46 pixels for
		' the caption.
		r.Inflate(-2, 0)
		' The caption stays on one line, centered vertically, and ends in an ellipsis when it is
		' wider than the rect.
		Using brush As New SolidBrush(drawParams.AppearanceData.ForeColor), format As New StringFormat(StringFormatFlags.NoWrap)
			format.LineAlignment = StringAlignment.Center
			format.Trimming = StringTrimming.EllipsisCharacter
			drawParams.Graphics.DrawString(Me.Caption, Me._band.Layout.Grid.Font, brush, r, format)
		End Using
	End Sub
End Class

' A group's header: its key, over the group's columns.
Friend Class GroupHeaderUIElement
	Inherits HeaderUIElementBase

	Friend Sub New(ByVal parent As UIElement, ByVal header As GroupHeader)
		MyBase.New(parent, header.Band)
		Me.PrimaryContext = header
	End Sub

	Friend ReadOnly Property Header As GroupHeader
		Get
			Return DirectCast(Me.PrimaryContext, GroupHeader)
		End Get
	End Property

	Protected Overrides ReadOnly Property Caption As String
		Get
			Return Me.Header.Group.Key
		End Get
	End Property
End Class

' The header line of a group's level that holds no column.
Friend Class EmptyLevelUIElement
	Inherits HeaderUIElementBase

	''' <summary>
	''' GetDropLocationInfo copies this into DropLocationInfo.Level when a header is dropped here.
	''' </summary>
	Private _level As Integer

	Friend Sub New(ByVal parent As UIElement, ByVal header As GroupHeader, ByVal level As Integer)
		MyBase.New(parent, header.Band)
		Me.PrimaryContext = header
		Me._level = level
	End Sub

	Friend ReadOnly Property Header As GroupHeader
		Get
			Return DirectCast(Me.PrimaryContext, GroupHeader)
		End Get
	End Property

	Friend ReadOnly Property Level As Integer
		Get
			Return Me._level
		End Get
	End Property

	''' <summary>
	''' With no text the element still draws its back color and border, giving a visible drop
	''' target.
	''' </summary>
	Protected Overrides ReadOnly Property Caption As String
		Get
			Return String.Empty
		End Get
	End Property
End Class

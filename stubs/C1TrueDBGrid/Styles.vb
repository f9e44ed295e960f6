' Part of the stand-in for the ComponentOne True DBGrid control (see C1TrueDBGrid.vb): cell
' styles and divider lines.
Namespace Global.C1.Win.C1TrueDBGrid

    ''' <summary>
    ''' Colours, font and alignment. Whatever a style does not set it takes from its parent style;
    ''' the grid's own Style takes the control's ForeColor and Font.
    ''' </summary>
    Public Class Style
        Private m_Parent As Style
        Private m_Grid As C1TrueDBGrid
        Private m_BackColor As Color?
        Private m_ForeColor As Color?
        Private m_Font As Font
        Private m_HorizontalAlignment As AlignHorzEnum?
        Private m_WrapText As Boolean?

        Friend Sub New(ByVal oParent As Style, Optional ByVal oGrid As C1TrueDBGrid = Nothing)
            m_Parent = oParent
            m_Grid = oGrid
        End Sub

        Friend ReadOnly Property bHasBackColor As Boolean
            Get
                Return m_BackColor.HasValue
            End Get
        End Property

        Public Property BackColor As Color
            Get
                If m_BackColor.HasValue Then Return m_BackColor.Value
                If m_Parent IsNot Nothing Then Return m_Parent.BackColor
                Return SystemColors.Window
            End Get
            Set(ByVal value As Color)
                m_BackColor = value
            End Set
        End Property

        Public Property ForeColor As Color
            Get
                If m_ForeColor.HasValue Then Return m_ForeColor.Value
                If m_Parent IsNot Nothing Then Return m_Parent.ForeColor
                Return m_Grid.ForeColor
            End Get
            Set(ByVal value As Color)
                m_ForeColor = value
            End Set
        End Property

        Public Property Font As Font
            Get
                If m_Font IsNot Nothing Then Return m_Font
                If m_Parent IsNot Nothing Then Return m_Parent.Font
                Return m_Grid.Font
            End Get
            Set(ByVal value As Font)
                m_Font = value
            End Set
        End Property

        Public Property HorizontalAlignment As AlignHorzEnum
            Get
                If m_HorizontalAlignment.HasValue Then Return m_HorizontalAlignment.Value
                If m_Parent IsNot Nothing Then Return m_Parent.HorizontalAlignment
                Return AlignHorzEnum.Near
            End Get
            Set(ByVal value As AlignHorzEnum)
                m_HorizontalAlignment = value
            End Set
        End Property

        Public Property WrapText As Boolean
            Get
                If m_WrapText.HasValue Then Return m_WrapText.Value
                If m_Parent IsNot Nothing Then Return m_Parent.WrapText
                Return False
            End Get
            Set(ByVal value As Boolean)
                m_WrapText = value
            End Set
        End Property
    End Class

    ''' <summary>A row or column divider.</summary>
    Public Class GridLines
        Public Property Style As LineStyleEnum = LineStyleEnum.Single
        Public Property Color As Color = SystemColors.ControlDark
    End Class

End Namespace

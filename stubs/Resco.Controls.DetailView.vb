' Stand-in for Resco.Controls.DetailView, the handheld's list-of-rows control. Each Item is a row
' of the view, drawn with standard WinForms controls: its Label, LabelWidth wide, and its value.
Namespace Resco.Controls.DetailView

    Public Enum ItemBorder
        Flat
        None
    End Enum

    Public Enum RescoItemStyle
        Normal
        Header
    End Enum

    Public Enum RescoComboBoxStyle
        DropDown
        DropDownList
    End Enum

    Public Class DetailView
        Inherits Panel

        Private m_oItems As ItemCollection
        Private m_iLabelWidth As Integer = 80
        Private m_oSelectedItem As Item

        Public Sub New()
            m_oItems = New ItemCollection(Me)
        End Sub

        Public ReadOnly Property Items As ItemCollection
            Get
                Return m_oItems
            End Get
        End Property

        Public Property LabelWidth As Integer
            Get
                Return m_iLabelWidth
            End Get
            Set(ByVal value As Integer)
                m_iLabelWidth = value
                LayoutItems()
            End Set
        End Property

        ''' <summary>
        ''' The row that last had the focus.
        ''' </summary>
        Public ReadOnly Property SelectedItem As Item
            Get
                Return m_oSelectedItem
            End Get
        End Property

        ''' <summary>
        ''' True while the focus is anywhere inside the view.
        ''' </summary>
        Public Shadows ReadOnly Property Focused As Boolean
            Get
                Return ContainsFocus
            End Get
        End Property

        Friend Sub SelectItem(ByVal p_oItem As Item)
            m_oSelectedItem = p_oItem
        End Sub

        Friend Sub RaiseKeyUp(ByVal e As KeyEventArgs)
            OnKeyUp(e)
        End Sub

        Friend Sub LayoutItems()
            Dim iTop As Integer = 0
            For Each oItem As Item In m_oItems
                iTop = oItem.LayoutRow(iTop, m_iLabelWidth, ClientSize.Width)
            Next
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            LayoutItems()
        End Sub
    End Class

    Public Class ItemCollection
        Inherits System.Collections.ObjectModel.Collection(Of Item)

        Private m_oView As DetailView

        Friend Sub New(ByVal p_oView As DetailView)
            m_oView = p_oView
        End Sub

        ''' <summary>
        ''' The row with that Name, or Nothing.
        ''' </summary>
        Default Public Overloads ReadOnly Property Item(ByVal p_sName As String) As Item
            Get
                For Each oItem As Item In Me
                    If oItem.Name = p_sName Then Return oItem
                Next
                Return Nothing
            End Get
        End Property

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As Item)
            MyBase.InsertItem(index, item)
            item.Attach(m_oView)
        End Sub
    End Class

    ''' <summary>
    ''' A plain row: its Text shows read-only. As a Header it is a title row across the whole view.
    ''' </summary>
    Public Class Item
        Private m_sName As String = String.Empty
        Private m_sLabel As String = String.Empty
        Protected m_sText As String = String.Empty
        Private m_iHeight As Integer = 16
        Private m_eStyle As RescoItemStyle = RescoItemStyle.Normal
        Private m_eItemBorder As ItemBorder = ItemBorder.Flat
        Private m_eLabelAlignment As HorizontalAlignment = HorizontalAlignment.Left
        Private m_eTextAlign As HorizontalAlignment = HorizontalAlignment.Left
        Private m_oLabelFont As Font
        Private m_oTextFont As Font
        Private m_bEnabled As Boolean = True
        Private m_bVisible As Boolean = True
        Private m_oView As DetailView
        Private m_oLabelControl As Label
        Protected m_oEditor As Control
        ''' <summary>
        ''' Set while the row itself writes to its controls, so their change events are not taken as typing.
        ''' </summary>
        Protected m_bUpdating As Boolean = False

        Public Property Name As String
            Get
                Return m_sName
            End Get
            Set(ByVal value As String)
                m_sName = value
                UpdateRow()
            End Set
        End Property

        Public Property Label As String
            Get
                Return m_sLabel
            End Get
            Set(ByVal value As String)
                m_sLabel = value
                UpdateRow()
            End Set
        End Property

        Public Overridable Property Text As String
            Get
                Return m_sText
            End Get
            Set(ByVal value As String)
                m_sText = If(value, String.Empty)
                UpdateRow()
            End Set
        End Property

        Public Property Value As Object
            Get
                Return Text
            End Get
            Set(ByVal value As Object)
                Text = If(value Is Nothing, String.Empty, value.ToString())
            End Set
        End Property

        Public Property Height As Integer
            Get
                Return m_iHeight
            End Get
            Set(ByVal value As Integer)
                m_iHeight = value
                UpdateRow()
            End Set
        End Property

        Public Property Style As RescoItemStyle
            Get
                Return m_eStyle
            End Get
            Set(ByVal value As RescoItemStyle)
                m_eStyle = value
                UpdateRow()
            End Set
        End Property

        Public Property ItemBorder As ItemBorder
            Get
                Return m_eItemBorder
            End Get
            Set(ByVal value As ItemBorder)
                m_eItemBorder = value
                UpdateRow()
            End Set
        End Property

        Public Property LabelAlignment As HorizontalAlignment
            Get
                Return m_eLabelAlignment
            End Get
            Set(ByVal value As HorizontalAlignment)
                m_eLabelAlignment = value
                UpdateRow()
            End Set
        End Property

        Public Property TextAlign As HorizontalAlignment
            Get
                Return m_eTextAlign
            End Get
            Set(ByVal value As HorizontalAlignment)
                m_eTextAlign = value
                UpdateRow()
            End Set
        End Property

        Public Property LabelFont As Font
            Get
                Return m_oLabelFont
            End Get
            Set(ByVal value As Font)
                m_oLabelFont = value
                UpdateRow()
            End Set
        End Property

        Public Property TextFont As Font
            Get
                Return m_oTextFont
            End Get
            Set(ByVal value As Font)
                m_oTextFont = value
                UpdateRow()
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return m_bEnabled
            End Get
            Set(ByVal value As Boolean)
                m_bEnabled = value
                UpdateRow()
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return m_bVisible
            End Get
            Set(ByVal value As Boolean)
                m_bVisible = value
                UpdateRow()
            End Set
        End Property

        ''' <summary>
        ''' Puts the focus in this row and makes it the view's SelectedItem.
        ''' </summary>
        Public Sub SetFocus()
            If m_oView Is Nothing Then Return
            m_oView.SelectItem(Me)
            m_oEditor.Select()
        End Sub

        Friend Sub Attach(ByVal p_oView As DetailView)
            m_oView = p_oView
            m_oLabelControl = New Label()
            m_oEditor = CreateEditor()
            AddHandler m_oEditor.Enter, Sub(sender As Object, e As EventArgs) m_oView.SelectItem(Me)
            AddHandler m_oEditor.KeyUp, Sub(sender As Object, e As KeyEventArgs) m_oView.RaiseKeyUp(e)
            AddHandler m_oEditor.TextChanged, AddressOf Editor_TextChanged
            m_oView.Controls.Add(m_oLabelControl)
            m_oView.Controls.Add(m_oEditor)
            UpdateRow()
        End Sub

        Protected Overridable Function CreateEditor() As Control
            Return New Label()
        End Function

        Protected Overridable Sub Editor_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            If Not m_bUpdating Then m_sText = m_oEditor.Text
        End Sub

        ''' <summary>
        ''' Shows the row's settings in its controls; the designer sets them after Items.Add.
        ''' </summary>
        Protected Sub UpdateRow()
            If m_oView Is Nothing Then Return
            m_bUpdating = True
            Try
                m_oLabelControl.Text = m_sLabel
                m_oLabelControl.TextAlign = ToContentAlignment(m_eLabelAlignment)
                If m_oLabelFont IsNot Nothing Then m_oLabelControl.Font = m_oLabelFont
                If m_oTextFont IsNot Nothing Then m_oEditor.Font = m_oTextFont
                m_oEditor.Name = m_sName
                m_oEditor.Enabled = m_bEnabled
                UpdateEditor()
            Finally
                m_bUpdating = False
            End Try
            m_oView.LayoutItems()
        End Sub

        Protected Overridable Sub UpdateEditor()
            Dim oLabel As Label = DirectCast(m_oEditor, Label)
            oLabel.Text = m_sText
            oLabel.TextAlign = ToContentAlignment(m_eTextAlign)
            oLabel.BorderStyle = If(m_eItemBorder = ItemBorder.None, BorderStyle.None, BorderStyle.FixedSingle)
        End Sub

        Private Shared Function ToContentAlignment(ByVal p_eAlignment As HorizontalAlignment) As ContentAlignment
            Select Case p_eAlignment
                Case HorizontalAlignment.Center
                    Return ContentAlignment.MiddleCenter
                Case HorizontalAlignment.Right
                    Return ContentAlignment.MiddleRight
                Case Else
                    Return ContentAlignment.MiddleLeft
            End Select
        End Function

        ''' <summary>
        ''' Places the row at p_iTop and gives the top of the next one. A Header, or a row with no
        ''' Label, shows its value across the whole width.
        ''' </summary>
        Friend Function LayoutRow(ByVal p_iTop As Integer, ByVal p_iLabelWidth As Integer, ByVal p_iWidth As Integer) As Integer
            Dim bWholeWidth As Boolean = (m_eStyle = RescoItemStyle.Header Or m_sLabel = String.Empty)
            m_oLabelControl.Visible = m_bVisible And Not bWholeWidth
            m_oEditor.Visible = m_bVisible
            If Not m_bVisible Then Return p_iTop
            If bWholeWidth Then
                m_oEditor.SetBounds(0, p_iTop, p_iWidth, m_iHeight)
            Else
                m_oLabelControl.SetBounds(0, p_iTop, p_iLabelWidth, m_iHeight)
                m_oEditor.SetBounds(p_iLabelWidth, p_iTop, p_iWidth - p_iLabelWidth, m_iHeight)
            End If
            Return p_iTop + m_iHeight
        End Function
    End Class

    ''' <summary>
    ''' An editable text row.
    ''' </summary>
    Public Class ItemTextBox
        Inherits Item

        Private m_cPasswordChar As Char = ChrW(0)

        Public Property PasswordChar As Char
            Get
                Return m_cPasswordChar
            End Get
            Set(ByVal value As Char)
                m_cPasswordChar = value
                UpdateRow()
            End Set
        End Property

        Protected Overrides Function CreateEditor() As Control
            Return New TextBox() With {.AutoSize = False}
        End Function

        Protected Overrides Sub UpdateEditor()
            Dim oTextBox As TextBox = DirectCast(m_oEditor, TextBox)
            If oTextBox.Text <> m_sText Then oTextBox.Text = m_sText
            oTextBox.PasswordChar = m_cPasswordChar
            oTextBox.TextAlign = TextAlign
            oTextBox.BorderStyle = If(ItemBorder = ItemBorder.None, BorderStyle.None, BorderStyle.FixedSingle)
        End Sub
    End Class

    ''' <summary>
    ''' A row with a combo filled from StringData; a drop-down list when DropDownStyle says so.
    ''' </summary>
    Public Class ItemComboBox
        Inherits Item

        Private m_sStringData As String() = New String() {}
        Private m_iSelectedIndex As Integer = -1
        Private m_eDropDownStyle As RescoComboBoxStyle = RescoComboBoxStyle.DropDown

        Public Property StringData As String()
            Get
                Return m_sStringData
            End Get
            Set(ByVal value As String())
                m_sStringData = If(value, New String() {})
                If m_sText = String.Empty And m_iSelectedIndex >= 0 And m_iSelectedIndex < m_sStringData.Length Then m_sText = m_sStringData(m_iSelectedIndex)
                UpdateRow()
            End Set
        End Property

        Public Property SelectedIndex As Integer
            Get
                Return m_iSelectedIndex
            End Get
            Set(ByVal value As Integer)
                m_iSelectedIndex = value
                If value >= 0 And value < m_sStringData.Length Then m_sText = m_sStringData(value)
                UpdateRow()
            End Set
        End Property

        Public Property DropDownStyle As RescoComboBoxStyle
            Get
                Return m_eDropDownStyle
            End Get
            Set(ByVal value As RescoComboBoxStyle)
                m_eDropDownStyle = value
                UpdateRow()
            End Set
        End Property

        Public Overrides Property Text As String
            Get
                Return m_sText
            End Get
            Set(ByVal value As String)
                m_iSelectedIndex = Array.IndexOf(m_sStringData, value)
                MyBase.Text = value
            End Set
        End Property

        Protected Overrides Function CreateEditor() As Control
            Dim oComboBox As New ComboBox()
            AddHandler oComboBox.SelectedIndexChanged, AddressOf Editor_TextChanged
            Return oComboBox
        End Function

        Protected Overrides Sub Editor_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            If m_bUpdating Then Return
            m_sText = m_oEditor.Text
            m_iSelectedIndex = DirectCast(m_oEditor, ComboBox).SelectedIndex
        End Sub

        Protected Overrides Sub UpdateEditor()
            Dim oComboBox As ComboBox = DirectCast(m_oEditor, ComboBox)
            oComboBox.DropDownStyle = If(m_eDropDownStyle = RescoComboBoxStyle.DropDownList, ComboBoxStyle.DropDownList, ComboBoxStyle.DropDown)
            If Not oComboBox.Items.Cast(Of String)().SequenceEqual(m_sStringData) Then
                oComboBox.Items.Clear()
                oComboBox.Items.AddRange(m_sStringData)
            End If
            If m_iSelectedIndex >= 0 And m_iSelectedIndex < m_sStringData.Length Then
                oComboBox.SelectedIndex = m_iSelectedIndex
            Else
                oComboBox.SelectedIndex = -1
                If m_eDropDownStyle = RescoComboBoxStyle.DropDown Then oComboBox.Text = m_sText
            End If
        End Sub
    End Class

End Namespace

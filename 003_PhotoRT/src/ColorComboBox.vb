Imports System.Drawing.Drawing2D
Imports System.ComponentModel

''' <summary>
''' Combobox, color-picker Dropdown control
''' </summary>
<ToolboxItem(True)> _
<ToolboxBitmap(GetType(ColorComboBox), "ColorComboBox.bmp")> _
<DebuggerStepThrough()> _
Public Class ColorComboBox : Inherits ComboBox


#Region " Variables/Accessories "

    ''' <summary>
    ''' The List of Colors in the Dropdown
    ''' </summary>
    ''' <seealso cref="Add"/>
    ''' <seealso cref="Remove"/>
    ''' <seealso cref="AddRange"/>
    ''' <seealso cref="RemoveRange"/>
    ''' <seealso cref="ClearColors"/>
    Private _ColorList As List(Of Color)

    ''' <summary>
    ''' Should we Sort the list of colors Alphabetically?
    ''' </summary>
    ''' <seealso cref="SortAlphabetically"/>
    Private _SortAlphabetical As Boolean

    ''' <summary>
    ''' Should we include the Transparent Color in the colors list?
    ''' </summary>
    ''' <seealso cref="IncludeTransparent"/>
    Private _IncludeTransparent As Boolean

    ''' <summary>
    ''' Add the System Colors to the List?
    ''' </summary>
    ''' <seealso cref="IncludeSystemColors"/>
    Private _IncludeSystemColors As Boolean

    ''' <summary>
    ''' The Minimum Size of the ComboBox
    ''' </summary>
    Private _MinimumSize As New Size(60, 21)

#End Region

#Region " Constructors "
    ''' <summary>
    ''' Construct the ColorComboBox
    ''' </summary>
    Public Sub New()
        PreInitialize()
        Initialize()
    End Sub

    ''' <summary>
    ''' Construct the ColorComboBox
    ''' </summary>
    ''' <param name="IncludeTransparent">Should we include the Transparent color in our list of colors?</param>
    ''' <param name="IncludeSystemColors">Should we include the System colors in our list of colors?</param>
    ''' <param name="Alphabetical">Should we sort the list of colors in the dropdown Alphabetically?</param>
    Public Sub New(ByVal IncludeTransparent As Boolean, _
                   ByVal IncludeSystemColors As Boolean, _
                   ByVal Alphabetical As Boolean)
        ' The fields are set before Initialize, which reads them to build the list.
        _IncludeTransparent = IncludeTransparent
        _IncludeSystemColors = IncludeSystemColors
        _SortAlphabetical = Alphabetical
        PreInitialize()
        Initialize()
    End Sub

    ''' <summary>
    ''' Initializes a new instance of ColorComboBox.
    ''' </summary>
    ''' <param name="TheColors">An Array of Colors to add to the ComboBox.</param>
    Public Sub New(ByVal TheColors As Color())
        ' Initialize is skipped, so only the given colours appear, and duplicates in TheColors are
        ' kept.
        PreInitialize()
        _ColorList.AddRange(TheColors)
        SetValues()
    End Sub
#End Region

#Region " Public Properties "

    ''' <summary>
    ''' Sort the list Alphabetically?
    ''' </summary>
    <Description("Sort the colors in the DropDown alphabetically")> _
    <DefaultValue(False)> _
    <Category("Colors")> _
    Public Property SortAlphabetically() As Boolean
        Get
            Return _SortAlphabetical
        End Get
        Set(ByVal value As Boolean)
            ' Unchanged values return early so Items is not rebuilt.
            If _SortAlphabetical = value Then Return
            _SortAlphabetical = value
            SetValues()
        End Set
    End Property

    ''' <summary>
    ''' Include the Transparent Color in the list?
    ''' </summary>
    <Description("Include the transparent color in the DropDown")> _
    <DefaultValue(False)> _
    <Category("Colors")> _
    Public Property IncludeTransparent() As Boolean
        Get
            Return _IncludeTransparent
        End Get
        Set(ByVal value As Boolean)
            If _IncludeTransparent = value Then Return
            _IncludeTransparent = value
            If value Then
                If Not _ColorList.Contains(Color.Transparent) Then
                    ' Transparent is appended at the end rather than at its place in the
                    ' known-colour order.
                    _ColorList.Add(Color.Transparent)
                    SetValues()
                End If
            Else
                If _ColorList.Contains(Color.Transparent) Then
                    _ColorList.Remove(Color.Transparent)
                    SetValues()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Include the System Colors in the list?
    ''' </summary>
    <Description("Include the system colors in the DropDown")> _
    <DefaultValue(False)> _
    <Category("Colors")> _
    Public Property IncludeSystemColors() As Boolean
        Get
            Return _IncludeSystemColors
        End Get
        Set(ByVal value As Boolean)
            If _IncludeSystemColors = value Then Return
            _IncludeSystemColors = value
            If value Then
                ' Only system colours are added or removed, so other colours, Transparent
                ' included, stay as they are.
                AddSystemColors()
            Else
                RemoveSystemColors()
            End If

        End Set
    End Property
#End Region

#Region " Hidden Properties "

    ''' <summary>Hide the Sorted property</summary>
    <Browsable(False)> _
    <EditorBrowsable(EditorBrowsableState.Never)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <DefaultValue(False)> _
    Public Shadows ReadOnly Property Sorted() As Boolean
        Get
            ' Shadows hides the base member only through a ColorComboBox reference. The base
            ' values are fixed in PreInitialize.
            Return False
        End Get
    End Property

    <Browsable(False)> _
    <EditorBrowsable(EditorBrowsableState.Never)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <DefaultValue(DrawMode.OwnerDrawFixed)> _
    Public Shadows ReadOnly Property DrawMode() As DrawMode
        Get
            Return Windows.Forms.DrawMode.OwnerDrawFixed
        End Get
    End Property

    <Browsable(False)> _
    <EditorBrowsable(EditorBrowsableState.Never)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <DefaultValue(ComboBoxStyle.DropDownList)> _
    Public Shadows ReadOnly Property DropDownStyle() As ComboBoxStyle
        Get
            Return Windows.Forms.ComboBoxStyle.DropDownList
        End Get
    End Property

    <Browsable(False)> _
    <EditorBrowsable(EditorBrowsableState.Never)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <DefaultValue("60, 21")> _
    Public Overloads ReadOnly Property MinimumSize() As Size
        Get
            Return _MinimumSize
        End Get
    End Property


#End Region

#Region " Public Methods "
    ''' <summary>
    ''' Adds the specified color to the combo box.
    ''' </summary>
    ''' <param name="Item">The item to add to the combo box.</param>
    <Description("Add a color to the DropDown")> _
    Public Sub Add(ByVal Item As Color)
        ' Duplicates are ignored. Every change rebuilds Items through SetValues, which clears the
        ' current selection.
        If _ColorList.Contains(Item) Then Return
        _ColorList.Add(Item)
        SetValues()
    End Sub

    ''' <summary>
    ''' Add the specified array of colors to the combo box.
    ''' </summary>
    ''' <param name="Items">The Colors to add.</param>
    <Description("Add an array of colors to the DropDown")> _
    Public Sub AddRange(ByVal Items() As Color)
        ' Items is rebuilt once after the whole array, not once per colour.
        For Each i As Color In Items
            If _ColorList.Contains(i) Then Continue For
            _ColorList.Add(i)
        Next
        SetValues()
    End Sub

    ''' <summary>
    ''' Removes the specified color from the combo box.
    ''' </summary>
    ''' <param name="Item">The item to remove from the combo box.</param>
    <Description("Removes a color from the DropDown")> _
    Public Sub Remove(ByVal Item As Color)
        If Not _ColorList.Contains(Item) Then Return
        _ColorList.Remove(Item)
        SetValues()
    End Sub

    ''' <summary>
    ''' Remove the specified array of colors from the combo box.
    ''' </summary>
    ''' <param name="Items">The Colors to remove.</param>
    Public Sub RemoveRange(ByVal Items() As Color)
        For Each i As Color In Items
            If Not _ColorList.Contains(i) Then Continue For
            _ColorList.Remove(i)
        Next
        SetValues()
    End Sub

    ''' <summary>
    ''' Clears the items within the combo box.
    ''' </summary>
    Public Sub ClearColors()
        _ColorList.Clear()
        SetValues()
    End Sub
#End Region

#Region " Private Initializers "
    ''' <summary>
    ''' Sets up default Properties and initializes the colors combobox.
    ''' </summary>
    Private Sub PreInitialize()
        ' Owner drawing with a fixed item height is what makes OnDrawItem paint the swatches.
        MyBase.DrawMode = Windows.Forms.DrawMode.OwnerDrawFixed
        MyBase.DropDownStyle = ComboBoxStyle.DropDownList
        MyBase.Sorted = False

        MyBase.MinimumSize = _MinimumSize

        ' Every other member uses _ColorList, so PreInitialize must run first in each constructor.
        _ColorList = New List(Of Color)()
    End Sub

    ''' <summary>
    ''' (RE)Initializes the Colors in the ComboBox.
    ''' </summary>
    Private Sub Initialize()
        ' The list is rebuilt from scratch from the KnownColor names.
        If DesignMode Then Return
        _ColorList.Clear()
        Dim TheColor As Color
        Dim sysnames As String() = [Enum].GetNames(GetType(KnownColor))
        ' Transparent is not a system colour. With both flags on, every known colour is kept; with
        ' system colours only, Transparent is dropped; with Transparent only, non-system colours
        ' plus Transparent are kept; with both off, non-system colours without Transparent are
        ' kept.
        For Each sysName As String In sysnames
            TheColor = Color.FromName(sysName)
            If _IncludeSystemColors Then
                If _IncludeTransparent Then
                    If Not _ColorList.Contains(TheColor) Then
                        _ColorList.Add(TheColor)
                    End If
                Else
                    If TheColor = Color.Transparent Then Continue For
                    If Not _ColorList.Contains(TheColor) Then
                        _ColorList.Add(TheColor)
                    End If
                End If
            Else
                If _IncludeTransparent Then
                    If Not TheColor.IsSystemColor Then
                        If Not _ColorList.Contains(TheColor) Then
                            _ColorList.Add(TheColor)
                        End If
                    End If
                Else
                    If TheColor.IsSystemColor Then Continue For
                    If TheColor = Color.Transparent Then Continue For
                    If Not _ColorList.Contains(TheColor) Then
                        _ColorList.Add(TheColor)
                    End If
                End If
            End If

        Next

        SetValues()
    End Sub

    ''' <summary>
    ''' Clears the items within the combobox and re-initializes them.
    ''' </summary>
    Private Sub SetValues()
        ' Items is emptied before the DesignMode check, so at design time the dropdown stays
        ' empty.
        MyBase.Items.Clear()
        If DesignMode Then Return
        With MyBase.Items
            .Clear()
            Dim TheColors As New List(Of Color)(_ColorList)
            If _SortAlphabetical Then TheColors.Sort(AddressOf SortAlphabetical)
            For i As Integer = 0 To TheColors.Count - 1
                .Add(TheColors.Item(i))
            Next
        End With
    End Sub

    ''' <summary>
    ''' Adds the System Colors to the list
    ''' </summary>
    Private Sub AddSystemColors()
        If DesignMode Then Return
        Dim TheColor As Color
        Dim sysnames As String() = [Enum].GetNames(GetType(KnownColor))
        For Each sysName As String In sysnames
            TheColor = Color.FromName(sysName)
            If TheColor.IsSystemColor Then
                If Not _ColorList.Contains(TheColor) Then
                    _ColorList.Add(TheColor)
                End If
            Else
                Continue For
            End If
        Next
        SetValues()
    End Sub

    ''' <summary>
    ''' Removes the System Colors From the List.
    ''' </summary>
    Private Sub RemoveSystemColors()
        If DesignMode Then Return
        ' Walking backwards keeps RemoveAt from shifting entries not yet visited.
        For i As Integer = _ColorList.Count - 1 To 0 Step -1
            If _ColorList.Item(i).IsSystemColor Then
                _ColorList.RemoveAt(i)
            Else
                Continue For
            End If
        Next
        SetValues()
    End Sub
#End Region

#Region " Drawing Methods "
    Protected Overrides Sub OnFontChanged(ByVal e As System.EventArgs)
        Select Case True
            ' The size is clamped to 8 to 12 pt. Setting Font raises this again, but the new size
            ' is in range, so nothing more happens.
            Case Me.Font.SizeInPoints > 12.0F : Me.Font = New Font(Me.Font.FontFamily, 12.0F, Me.Font.Style)
            Case Me.Font.SizeInPoints < 8.0F : Me.Font = New Font(Me.Font.FontFamily, 8.0F, Me.Font.Style)
            Case Else : MyBase.OnFontChanged(e)
        End Select
    End Sub

    Protected Overrides Sub OnDrawItem(ByVal e As System.Windows.Forms.DrawItemEventArgs)
        MyBase.OnDrawItem(e)

        e.DrawBackground()
        e.DrawFocusRectangle()

        ' e.Index is -1 when there is no item to draw, such as the closed box with nothing
        ' selected.
        If e.Index > -1 AndAlso Items.Count > 0 Then

            ' White text goes on the selection highlight, black text everywhere else.
            Dim brush As Brush = If((e.State And DrawItemState.Selected) = DrawItemState.Selected, Brushes.White, Brushes.Black)

            If TypeOf Items(e.Index) Is Color Then
                Dim TheColor As Color = DirectCast(Items(e.Index), Color)
                ' For an item 16 px high, the swatch is 13 × 11 at x = 5. Inflating by 1 gives a
                ' 15 × 13 black border at x = 4, and the text starts at x = 21.
                Dim colorRect As New Rectangle(5, e.Bounds.Top + 2, e.Bounds.Height - 3, e.Bounds.Height - 5)
                Using ThePen As New Pen(TheColor)
                    e.Graphics.DrawRectangle(ThePen, colorRect)
                End Using
                Using TheBrush As New SolidBrush(TheColor)
                    e.Graphics.FillRectangle(TheBrush, colorRect)
                End Using
                colorRect.Inflate(1, 1)
                e.Graphics.DrawRectangle(Pens.Black, colorRect)

                Dim TextBrush As Brush = brush
                If Not Me.Enabled Then TextBrush = Brushes.Gray
                ' The text is centred vertically, (item height - font height) \ 2 below the item
                ' top.
                e.Graphics.DrawString(TheColor.Name, Me.Font, TextBrush, e.Bounds.Height + 5, (e.Bounds.Height - Me.Font.Height) \ 2 + e.Bounds.Top)
            Else
                e.Graphics.DrawString(Items(e.Index).ToString(), Me.Font, brush, e.Bounds.Height + 5, (e.Bounds.Height - Me.Font.Height) \ 2 + e.Bounds.Top)
            End If
        End If
    End Sub
#End Region

#Region " Sorting Algorithms "

    Private Function SortColors(ByVal x As Color, ByVal y As Color) As Integer
        ' Hue decides first, then saturation, then brightness; the result is 0 only when all three
        ' are equal.
        Dim hueCompare As Integer = x.GetHue().CompareTo(y.GetHue())
        Dim saturationCompare As Integer = x.GetSaturation().CompareTo(y.GetSaturation())
        Dim brightnessCompare As Integer = x.GetBrightness().CompareTo(y.GetBrightness())
        Select Case True
            Case hueCompare <> 0 : Return hueCompare
            Case saturationCompare <> 0 : Return saturationCompare
            Case brightnessCompare <> 0 : Return brightnessCompare
            Case Else : Return 0
        End Select
    End Function
    Private Function SortAlphabetical(ByVal x As Color, ByVal y As Color) As Integer

        ' Names are compared with the current culture.
        Return x.Name.CompareTo(y.Name)
    End Function

#End Region


End Class

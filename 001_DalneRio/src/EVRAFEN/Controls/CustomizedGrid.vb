Namespace EVRAFEN.Controls
    ''' <summary>
    ''' Serves only as an outer scope: the structures below are private to it, so only the nested
    ''' MyGrid and MySuperGrid can use them.
    ''' </summary>
    Public Class CustomizedGrid
        Friend Diff As Integer
        ''' <summary>
        ''' One column's layout. ColumnLeft is the unscrolled x offset, the running sum of the
        ''' widths of the columns before it, and LeftPad is applied only while drawing.
        ''' </summary>
        Private Structure SupGridColumn
            Public ColumnWidth As Integer
            Public ColumnLeft As Integer
            Public HeaderText As String
            Public ColumnIndex As Integer
        End Structure
        ''' <summary>
        ''' One cell. When IconValue is True, CellText is not shown: CInt parses it as an index into
        ''' the icon array.
        ''' </summary>
        Private Structure SupGridItem
            Public CellTop As Integer
            Public CellWidth As Integer
            Public CellText As String
            Public LineIndex As Integer
            Public ColumnIndex As Integer
            Public IconValue As Boolean
        End Structure
        ''' <summary>
        ''' Per-line record. DataIndex is the caller's own key for the row, which LineDataIndex
        ''' returns for the selected line.
        ''' </summary>
        Private Structure SupGridLine
            Public LineIndex As Integer
            Public LineTop As Integer
            Public DataIndex As Integer
        End Structure
        ''' <summary>
        ''' Pairs a bitmap with ImageAttributes whose colour key makes the bitmap's top-left pixel
        ''' colour transparent when it is drawn.
        ''' </summary>
        Private Structure grIcons
            Public Icn As Bitmap
            Public imAttr As System.Drawing.Imaging.ImageAttributes
        End Structure


        ''' <summary>
        ''' Holds the grid data, paints it, and handles line selection and column resizing by mouse.
        ''' It has no scrollbars of its own; the host sets the visible range and the horizontal
        ''' offset.
        ''' </summary>
        Friend Class MyGrid
            Inherits System.Windows.Forms.Control

            ''' <summary>
            ''' ColumnResize and TableHeightResize are raised at the end of every OnPaint, not only
            ''' when sizes change. LineClick is raised when MouseDown hits a visible cell.
            ''' </summary>
            Public Event TableHeightResize()
            Public Event ColumnResize()
            Public Event LineClick(ByVal e As System.Windows.Forms.MouseEventArgs)
            Public Event ChangeVerticalScrol()

            ''' <summary>
            ''' Location of the last MouseDown, used for the cell hit test.
            ''' </summary>
            Dim SelMousePos As Point
            Dim PrevSel As Rectangle
            ''' <summary>
            ''' Horizontal scroll offset in pixels. Painting takes it off the first column's width,
            ''' and cells to the right shift left by that amount.
            ''' </summary>
            Public LeftPad As Integer
            ''' <summary>
            ''' Zero-based line numbers that bound the paint loop. LastLineToDisplay also bounds the
            ''' range that SelClear accepts.
            ''' </summary>
            Public FirstLineToDisplay As Integer
            Public LastLineToDisplay As Integer

            ''' <summary>
            ''' Icon n, counted in the order icons were added, sits at index n, and slot 0 stays
            ''' empty. See AddIcon.
            ''' </summary>
            Dim Icons() As grIcons
            Dim IcnIndex As Integer

            ''' <summary>
            ''' Item is filled in call order and read as row-major. Line is indexed by the LineIndex
            ''' value passed to AddLine.
            ''' </summary>
            Dim Item() As SupGridItem
            Dim Column() As SupGridColumn
            Dim Line() As SupGridLine

            ''' <summary>
            ''' Grows by 15 on each AddLine and becomes that line's LineTop, whatever Hgt is.
            ''' </summary>
            Dim yCor As Integer
            ''' <summary>
            ''' Pixel height of every row, from the constructor.
            ''' </summary>
            Dim Hgt As Integer

            Dim ItemCount As Integer
            ''' <summary>
            ''' Tracks which row brush the paint loop is using: 0 means AltColor, 1 means MainColor.
            ''' It is carried from item to item so the brush flips only at line changes.
            ''' </summary>
            Dim CurBrushInd As Integer
            Dim ColumnCount As Integer
            Dim LineIndex As Integer

            Public MainColor As Color
            Public AltColor As Color
            Public SelColor As Color
            Public SelTextColor As Color
            Public TextColor As Color
            Public HeadersColor As Color
            Public HeadersBorderColor As Color
            Public HeadersTextColor As Color
            Public DisplayHeaders As Boolean
            ''' <summary>
            ''' Number of AddLine calls. The host multiplies it by the line height to size the
            ''' vertical scrollbar.
            ''' </summary>
            Public Lines As Integer
            ''' <summary>
            ''' -1 means no selection. LineDataIndex and SelectedItemValue index arrays with it, so
            ''' they need a real line number.
            ''' </summary>
            Public SelectedLine As Integer = -1
            ''' <summary>
            ''' Upper limit on the control's width after a column drag; the host sets it on resize
            ''' and on clear.
            ''' </summary>
            Public PreviousWidth As Integer

            ''' <summary>
            ''' DragColumn is True from a MouseDown on a header grip until MouseUp. PickedColumn is
            ''' that column, and DragLine is the x of the guide line drawn on screen.
            ''' </summary>
            Dim DragColumn As Boolean
            Dim PickedColumn As Integer
            Dim DragLine As Integer
            Dim MousePressed As Boolean
            Dim asm As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly

            ''' <summary>
            ''' The most recently added icon bitmap. Its width and height size every icon drawn,
            ''' whichever icon the cell names.
            ''' </summary>
            Dim MyBitMap As System.Drawing.Bitmap
            Dim imAttr As System.Drawing.Imaging.ImageAttributes

            ''' <summary>
            ''' Takes the visible line range and the row height, sets default colours and shows
            ''' headers. Data arrays stay unallocated until the first Add call.
            ''' </summary>
            Sub New(ByVal FirstLine As Integer, ByVal LastLine As Integer, ByVal LineHeight As Integer)
                Me.FirstLineToDisplay = FirstLine
                Me.LastLineToDisplay = LastLine
                Me.Hgt = LineHeight
                Me.yCor = 0
                Me.MainColor = Color.White
                Me.AltColor = Color.White
                Me.TextColor = Color.Black
                Me.DisplayHeaders = True
                Me.HeadersColor = Color.Silver
                Me.HeadersTextColor = Color.Black
                Me.HeadersBorderColor = Color.Black
                Me.SelColor = Color.DarkBlue
                Me.SelTextColor = Color.Gold
                Me.IcnIndex = 1
            End Sub
            ''' <summary>
            ''' Example: the first call raises IcnIndex from 1 to 2, resizes Icons to indices 0..2
            ''' and stores the bitmap at index 1. The second call stores at index 2. A cell whose
            ''' text is "1" therefore draws the first added icon.
            ''' </summary>
            Public Sub AddIcon(ByVal Image As Bitmap)
                Me.IcnIndex = Me.IcnIndex + 1
                ReDim Preserve Me.Icons(IcnIndex)
                MyBitMap = Image
                imAttr = New System.Drawing.Imaging.ImageAttributes
                ' The low and high colour keys are the same pixel colour, so only that exact
                ' colour becomes transparent.
                imAttr.SetColorKey(MyBitMap.GetPixel(0, 0), MyBitMap.GetPixel(0, 0))
                Me.Icons(Me.IcnIndex - 1).Icn = MyBitMap
                Me.Icons(Me.IcnIndex - 1).imAttr = imAttr
            End Sub
            ''' <summary>
            ''' Sum of all column widths, in unscrolled pixels. UBound raises an error if no column
            ''' was ever added.
            ''' </summary>
            Public ReadOnly Property TableWidth() As Integer
                Get
                    Dim j As Integer
                    Dim RetValue As Integer
                    For j = 0 To UBound(Me.Column)
                        RetValue = RetValue + Me.Column(j).ColumnWidth
                    Next
                    Return RetValue
                End Get
            End Property
            ''' <summary>
            ''' Reads the Line slot numbered by SelectedLine. With no selection (-1) the index is
            ''' out of range.
            ''' </summary>
            Public ReadOnly Property LineDataIndex() As Integer
                Get
                    Return Me.Line(Me.SelectedLine).DataIndex
                End Get
            End Property
            ''' <summary>
            ''' Row-major lookup: with SelectedLine 2, four columns and iCol 1, the index is 2 × 4 +
            ''' 1 = 9. For an icon cell it returns the icon index text.
            ''' </summary>
            Default Public ReadOnly Property SelectedItemValue(ByVal iCol As Integer) As Object
                Get
                    Dim ItemIndex As Integer = Me.SelectedLine * (UBound(Me.Column) + 1) + iCol
                    Return Me.Item(ItemIndex).CellText
                End Get
            End Property
            ''' <summary>
            ''' Appends one cell. The position in the array decides whether the paint loop reaches
            ''' the cell, while LineNum decides its row break and colour and ColumnNum its x
            ''' position. Callers therefore add cells line by line, one per column, in column order.
            ''' </summary>
            Public Sub AddItem(ByVal Value As String, ByVal ColumnNum As Integer, ByVal LineNum As Integer, ByVal IsIcon As Boolean)
                Me.ItemCount = Me.ItemCount + 1
                ReDim Preserve Me.Item(Me.ItemCount - 1)
                Me.Item(Me.ItemCount - 1).LineIndex = LineNum
                Me.Item(Me.ItemCount - 1).ColumnIndex = ColumnNum
                Me.Item(Me.ItemCount - 1).CellText = Value
                Me.Item(Me.ItemCount - 1).IconValue = IsIcon
            End Sub
            ''' <summary>
            ''' Appends a column to the right of the last. With widths 100 then 80, the ColumnLeft
            ''' values are 0 and 100, and a third column starts at 180.
            ''' </summary>
            Public Sub AddColumn(ByVal Title As String, ByVal WidthValue As Integer)
                Me.ColumnCount = Me.ColumnCount + 1
                ReDim Preserve Me.Column(Me.ColumnCount - 1)
                Me.Column(Me.ColumnCount - 1).ColumnWidth = WidthValue
                Me.Column(Me.ColumnCount - 1).HeaderText = Title
                If (Me.ColumnCount - 1) > 0 Then
                    Me.Column(Me.ColumnCount - 1).ColumnLeft = Me.Column(Me.ColumnCount - 2).ColumnLeft + Me.Column(Me.ColumnCount - 2).ColumnWidth
                Else
                    Me.Column(Me.ColumnCount - 1).ColumnLeft = 0
                End If
            End Sub
            ''' <summary>
            ''' Example: AddLine(0, 7) as the first call creates Line(0) with LineIndex 1, DataIndex
            ''' 7 and LineTop 15. ReDim Preserve sizes the array to the index passed, so a lower
            ''' index than before shrinks it and drops the later lines.
            ''' </summary>
            Public Sub AddLine(ByVal LineIndex As Integer, ByVal DataIndex As Integer)
                Me.yCor = Me.yCor + 15
                Me.Lines = Me.Lines + 1
                ' The parameter is changed in place, so the stored LineIndex is one-based while
                ' the array slot is the zero-based value the caller passed.
                LineIndex = LineIndex + 1
                ReDim Preserve Me.Line(LineIndex - 1)
                Me.Line(LineIndex - 1).LineIndex = LineIndex
                Me.Line(LineIndex - 1).LineTop = Me.yCor
                Me.Line(LineIndex - 1).DataIndex = DataIndex
            End Sub
            ''' <summary>
            ''' Repaints the whole control: background, headers, the visible cells with alternating
            ''' colours and the selection highlight, then the header bottom edge. It finishes by
            ''' raising the two size events the host listens to. The visible range comes from
            ''' FirstLineToDisplay and LastLineToDisplay, and the horizontal shift comes from
            ''' LeftPad.
            ''' </summary>
            Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
                Dim LineBrush As New SolidBrush(Me.MainColor)
                Dim AltLineBrush As New SolidBrush(Me.AltColor)
                Dim CurBrush As SolidBrush = AltLineBrush
                Dim TextLeft As Integer
                Dim PaintedLineTop As Integer
                Dim BorderPen As New Pen(Color.Gray)
                Dim TextBr As New SolidBrush(Me.TextColor)

                Dim i As Integer
                Dim j As Integer
                Dim Overflow As Integer = 0
                Dim StartPos As Integer
                Dim ItemWidth As Integer
                Dim l As Integer
                Dim HdrBrush As New SolidBrush(Me.HeadersColor)
                Dim HdrTextBrush As New SolidBrush(Me.HeadersTextColor)
                Dim HdrPen As New Pen(Me.HeadersBorderColor)
                Dim SelBr As New SolidBrush(Me.SelColor)
                Dim SelTextBr As New SolidBrush(Me.SelTextColor)
                Dim HdrFont As New Font("Tahoma", 8.25, FontStyle.Bold)
                Dim CellFont As New Font("Tahoma", 8.25, FontStyle.Regular)

                Dim ErBrush As New SolidBrush(Color.Silver)
                Dim gr As Graphics = e.Graphics
                ' The silver background is filled before the empty check, so a grid with no items
                ' still shows it, but without headers.
                gr.FillRectangle(ErBrush, 0, 0, Me.Width, Me.Height)
                ErBrush.Dispose()
                If Me.ItemCount = 0 Then Return
                If Me.DisplayHeaders = True Then
                    ' Rows start below the 17-pixel header strip. Without headers, PaintedLineTop
                    ' keeps its default of 0.
                    PaintedLineTop = 17
                    For i = 0 To UBound(Me.Column)
                        ' The column at ColumnLeft 0 absorbs the scroll. With LeftPad 30 and width
                        ' 100, it is drawn 70 wide with its text at x -30, and Overflow becomes
                        ' -70. The next column then starts at 70 at full width, so every later
                        ' column shifts left by 30.
                        If Me.Column(i).ColumnLeft = 0 Then
                            StartPos = Me.Column(i).ColumnLeft
                            TextLeft = Me.Column(i).ColumnLeft - Me.LeftPad
                            ItemWidth = Me.Column(i).ColumnWidth - Me.LeftPad
                            Overflow = StartPos - ItemWidth
                        Else
                            ' A positive Overflow means LeftPad went past the first column's width.
                            ' That overflow is taken off this column's width.
                            If Overflow > 0 Then
                                StartPos = StartPos + ItemWidth
                                TextLeft = StartPos
                                ItemWidth = Me.Column(i).ColumnWidth - Overflow
                                Overflow = StartPos - ItemWidth
                            Else
                                StartPos = StartPos + ItemWidth
                                TextLeft = StartPos
                                ItemWidth = Me.Column(i).ColumnWidth
                                Overflow = 0
                            End If
                        End If
                        Dim Header As New Rectangle(StartPos, 0, ItemWidth, 17)
                        gr.FillRectangle(HdrBrush, Header)
                        gr.DrawRectangle(HdrPen, Header)
                        ' Text is inset 3 pixels right and 2 pixels down from the header's left
                        ' edge, before the LeftPad shift is applied.
                        gr.DrawString(Me.Column(i).HeaderText, HdrFont, HdrTextBrush, CSng(TextLeft) + 3.0!, CSng(Header.Top) + 2.0!)
                    Next
                    ' Reset so the cell loop starts its own chain of column positions.
                    Overflow = 0
                End If
                ' The visible item range comes from the row-major layout. With FirstLineToDisplay
                ' 5 and 4 columns, drawing starts at item 20. The loop also stops at the end of
                ' the item array.
                Dim FirstDrawnItem As Integer = Me.FirstLineToDisplay * (UBound(Me.Column) + 1)
                Dim LastDrawnItem As Integer = (Me.LastLineToDisplay - 1) * (UBound(Me.Column) + 1)
                ' Example: with FirstLineToDisplay 4 this gives 1. The first item differs in line
                ' from the item before it, so the brush flips to AltColor and CurBrushInd becomes
                ' 0.
                Me.CurBrushInd = (Me.FirstLineToDisplay + 1) Mod 2

                For j = FirstDrawnItem To LastDrawnItem
                    If j > UBound(Me.Item) Then Exit For
                    ' Colour alternation flips each time the line index changes between
                    ' consecutive items, starting from the parity of the first displayed line, so
                    ' even lines take AltColor and odd lines MainColor however the view is scrolled.
                    If j = 0 Then
                        CurBrush = AltLineBrush
                        Me.CurBrushInd = 0
                    Else
                        If Me.Item(j).LineIndex <> Me.Item(j - 1).LineIndex Then
                            If Me.CurBrushInd = 0 Then
                                CurBrush = LineBrush
                                Me.CurBrushInd = 1
                            Else
                                CurBrush = AltLineBrush
                                Me.CurBrushInd = 0
                            End If
                        End If
                    End If
                    ' The first displayed line stays at the top of the row area. Each later line
                    ' change moves down one row height.
                    If Item(j).LineIndex <> Me.FirstLineToDisplay Then
                        If j <> 0 Then
                            If Me.Item(j).LineIndex <> Me.Item(j - 1).LineIndex Then
                                PaintedLineTop = PaintedLineTop + Me.Hgt
                            End If
                        End If
                    End If
                    ' The same column geometry as the headers. It restarts at each line's first
                    ' column, so every row lines up with the shifted headers.
                    If Me.Column(Me.Item(j).ColumnIndex).ColumnLeft = 0 Then
                        StartPos = Me.Column(Me.Item(j).ColumnIndex).ColumnLeft
                        TextLeft = Me.Column(Me.Item(j).ColumnIndex).ColumnLeft - Me.LeftPad
                        ItemWidth = Me.Column(Me.Item(j).ColumnIndex).ColumnWidth - Me.LeftPad
                        Overflow = StartPos - ItemWidth
                    Else
                        If Overflow > 0 Then
                            StartPos = StartPos + ItemWidth
                            TextLeft = StartPos
                            ItemWidth = Me.Column(Me.Item(j).ColumnIndex).ColumnWidth - Overflow
                            Overflow = StartPos - ItemWidth
                        Else
                            StartPos = StartPos + ItemWidth
                            TextLeft = StartPos
                            ItemWidth = Me.Column(Me.Item(j).ColumnIndex).ColumnWidth
                            Overflow = 0
                        End If
                    End If
                    Dim Cell As New Rectangle(StartPos, PaintedLineTop, ItemWidth, Me.Hgt)
                    ' For the selected row the fill comes after the border and covers it. Other
                    ' rows get their border drawn over the fill.
                    If Me.Item(j).LineIndex = Me.SelectedLine Then
                        gr.DrawRectangle(BorderPen, Cell)
                        gr.FillRectangle(SelBr, Cell)
                    Else
                        gr.FillRectangle(CurBrush, Cell)
                        gr.DrawRectangle(BorderPen, Cell)
                    End If
                    If Me.Item(j).IconValue = False Then
                        If Me.Item(j).LineIndex = Me.SelectedLine Then
                            gr.DrawString(Me.Item(j).CellText, CellFont, SelTextBr, CSng(TextLeft) + 3.0!, CSng(Cell.Top) + 2.0!)
                        Else
                            gr.DrawString(Me.Item(j).CellText, CellFont, TextBr, CSng(TextLeft) + 3.0!, CSng(Cell.Top) + 2.0!)
                        End If
                    Else
                        ' CellText gives the icon slot. The image is drawn at the size of the last
                        ' added bitmap, with that icon's transparency key.
                        e.Graphics.DrawImage(Me.Icons(CInt(Me.Item(j).CellText)).Icn, New Rectangle(TextLeft + 3, Cell.Y, Me.MyBitMap.Width, Me.MyBitMap.Height), 0, 0, Me.MyBitMap.Width, MyBitMap.Height, GraphicsUnit.Pixel, Me.Icons(CInt(Me.Item(j).CellText)).imAttr)
                    End If
                Next
                Overflow = 0

                ' A zero-height rectangle at y 17 draws a horizontal line under each header. It is
                ' drawn after the cells so that cell borders do not cover it.
                If Me.DisplayHeaders = True Then
                    For l = 0 To UBound(Me.Column)
                        If Me.Column(l).ColumnLeft = 0 Then
                            StartPos = Me.Column(l).ColumnLeft
                            TextLeft = Me.Column(l).ColumnLeft - Me.LeftPad
                            ItemWidth = Me.Column(l).ColumnWidth - Me.LeftPad
                            Overflow = StartPos - ItemWidth
                        Else
                            If Overflow > 0 Then
                                StartPos = StartPos + ItemWidth
                                TextLeft = StartPos
                                ItemWidth = Me.Column(l).ColumnWidth - Overflow
                                Overflow = StartPos - ItemWidth
                            Else
                                StartPos = StartPos + ItemWidth
                                TextLeft = StartPos
                                ItemWidth = Me.Column(l).ColumnWidth
                                Overflow = 0
                            End If
                        End If
                        Dim Header As New Rectangle(StartPos, 17, ItemWidth, 0)
                        gr.DrawRectangle(HdrPen, Header)
                    Next
                End If
                ' Raised on every paint so the host can recheck whether the horizontal scrollbar
                ' is needed and reset the vertical scroll maximum.
                RaiseEvent ColumnResize()
                RaiseEvent TableHeightResize()
                LineBrush.Dispose()
                AltLineBrush.Dispose()
                TextBr.Dispose()
                CurBrush.Dispose()
                BorderPen.Dispose()
                HdrBrush.Dispose()
                HdrTextBrush.Dispose()
                HdrPen.Dispose()
                SelBr.Dispose()
                SelTextBr.Dispose()
                HdrFont.Dispose()
                CellFont.Dispose()
            End Sub


            ''' <summary>
            ''' A press near a header's right edge starts a column drag. Otherwise it clears the old
            ''' selection, finds the visible cell under the pointer, selects its line and raises
            ''' LineClick. Any exception inside is caught and ignored, so a failed hit test just
            ''' leaves the selection as it was.
            ''' </summary>
            Private Sub MyGrid_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
                Try
                    Dim i As Integer
                    Dim Overflow As Integer
                    Dim StartPos As Integer
                    Dim ItemWidth As Integer

                    If Me.DisplayHeaders = True Then
                        For i = 0 To UBound(Me.Column)
                            If Me.Column(i).ColumnLeft = 0 Then
                                StartPos = Me.Column(i).ColumnLeft
                                ItemWidth = Me.Column(i).ColumnWidth - Me.LeftPad
                                Overflow = StartPos - ItemWidth
                            Else
                                If Overflow > 0 Then
                                    StartPos = StartPos + ItemWidth
                                    ItemWidth = Me.Column(i).ColumnWidth - Overflow
                                    Overflow = StartPos - ItemWidth
                                Else
                                    StartPos = StartPos + ItemWidth
                                    ItemWidth = Me.Column(i).ColumnWidth
                                    Overflow = 0
                                End If
                            End If
                            ' The grip is 6 pixels wide, centred on the column's drawn right edge,
                            ' and 15 pixels tall. For a first column 100 wide with no scroll, it
                            ' spans x 97 to 102.
                            Dim Grip As New Rectangle(StartPos + (ItemWidth - 3), 0, 6, 15)
                            If Grip.Contains(e.X, e.Y) Then
                                Dim br As New SolidBrush(Color.Black)
                                ' The guide is drawn straight onto the control rather than in
                                ' OnPaint. MouseMove erases it by invalidating the old strip, and
                                ' MouseUp by invalidating everything.
                                Dim Guide As Graphics = Me.CreateGraphics
                                Guide.FillRectangle(br, e.X, 0, 2, Me.Height)
                                Guide.Dispose()
                                br.Dispose()
                                Me.DragLine = e.X
                                Me.DragColumn = True
                                Me.PickedColumn = i
                                Exit For
                            End If
                        Next
                    End If
                    ' Stored even when a drag starts. Only the click path reads it.
                    Me.SelMousePos = e.Location
                    If Me.DragColumn = False Then
                        'Se ho premuto sulla linea allora è un click e rimuovo l'eventuale selezione precedente
                        SelClear(Me.SelectedLine)
                        Dim j As Integer
                        Dim YCor As Integer
                        If Me.DisplayHeaders = True Then
                            YCor = 17
                        Else
                            YCor = 0
                        End If
                        ' The same visible item range as OnPaint, so only drawn cells can be hit.
                        Dim FirstDrawnItem As Integer = Me.FirstLineToDisplay * (UBound(Me.Column) + 1)
                        Dim LastDrawnItem As Integer = (Me.LastLineToDisplay - 1) * (UBound(Me.Column) + 1)
                        For i = FirstDrawnItem To LastDrawnItem
                            If i > UBound(Me.Item) Then Exit For
                            If Me.Item(i).LineIndex <> Me.FirstLineToDisplay Then
                                If i <> 0 Then
                                    If Me.Item(i).LineIndex <> Me.Item(i - 1).LineIndex Then
                                        YCor = YCor + Me.Hgt
                                    End If
                                End If
                            End If
                            ' Hit rectangles use the stored ColumnLeft and ColumnWidth, without
                            ' the LeftPad shift used when painting.
                            Dim Cell As New Rectangle(Me.Column(Item(i).ColumnIndex).ColumnLeft, YCor, Me.Column(Item(i).ColumnIndex).ColumnWidth, Me.Hgt)
                            If Cell.Contains(Me.SelMousePos.X, Me.SelMousePos.Y) Then
                                Me.SelectedLine = Me.Item(i).LineIndex
                                Dim Width As Integer = 0
                                For j = 0 To UBound(Me.Column)
                                    Width += Me.Column(j).ColumnWidth
                                Next
                                ' A full-row rectangle spanning the summed column widths at the
                                ' row's top.
                                Me.PrevSel = New Rectangle(0, YCor, Width, Me.Hgt)
                                ' Paints the highlight at once. Later paints keep it because
                                ' OnPaint compares each item's line with SelectedLine.
                                Me.Selection()
                                ' New arguments always report a single left click at the pointer's
                                ' position in grid coordinates. The host adds its own offsets
                                ' before passing them on.
                                Dim Eargs As New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 1, e.X, e.Y, 0)
                                RaiseEvent LineClick(Eargs)
                                Exit For
                            End If
                        Next
                    End If
                Catch ex As Exception
                End Try
            End Sub
            ''' <summary>
            ''' Paints the selected line in selection colours straight onto the control. The row top
            ''' is found by counting rows from FirstLineToDisplay. Cell positions follow the same
            ''' LeftPad chain as OnPaint, so the highlight lines up with the painted cells. Cell
            ''' borders are not drawn here.
            ''' </summary>
            Private Sub Selection()
                Dim FirstDrawnItem As Integer = Me.SelectedLine * (UBound(Me.Column) + 1)
                Dim LastDrawnItem As Integer = Me.SelectedLine * (UBound(Me.Column) + 1) + UBound(Me.Column)
                Dim Gr As Graphics = Me.CreateGraphics
                Dim Overflow As Integer
                Dim StartPos As Integer
                Dim TextLeft As Integer
                Dim ItemWidth As Integer
                Dim SelBr As New SolidBrush(Me.SelColor)
                Dim SelTextBr As New SolidBrush(Me.SelTextColor)
                Dim CellFont As New Font("Tahoma", 8.25, FontStyle.Regular)

                Dim j As Integer
                Dim YCor As Integer
                If Me.DisplayHeaders = True Then
                    YCor = 17
                Else
                    YCor = 0
                End If
                For j = Me.FirstLineToDisplay To Me.SelectedLine
                    If j <> Me.FirstLineToDisplay Then YCor = YCor + Me.Hgt
                Next

                For j = FirstDrawnItem To LastDrawnItem
                    If j > UBound(Me.Item) Then Exit For
                    If Me.Column(Me.Item(j).ColumnIndex).ColumnLeft = 0 Then
                        StartPos = Me.Column(Me.Item(j).ColumnIndex).ColumnLeft
                        TextLeft = Me.Column(Me.Item(j).ColumnIndex).ColumnLeft - Me.LeftPad
                        ItemWidth = Me.Column(Me.Item(j).ColumnIndex).ColumnWidth - Me.LeftPad
                        Overflow = StartPos - ItemWidth
                    Else
                        If Overflow > 0 Then
                            StartPos = StartPos + ItemWidth
                            TextLeft = StartPos
                            ItemWidth = Me.Column(Me.Item(j).ColumnIndex).ColumnWidth - Overflow
                            Overflow = StartPos - ItemWidth
                        Else
                            StartPos = StartPos + ItemWidth
                            TextLeft = StartPos
                            ItemWidth = Me.Column(Me.Item(j).ColumnIndex).ColumnWidth
                            Overflow = 0
                        End If
                    End If
                    Dim Cell As New Rectangle(StartPos, YCor, ItemWidth, Me.Hgt)
                    Gr.FillRectangle(SelBr, Cell)
                    If Me.Item(j).IconValue = False Then
                        Gr.DrawString(Me.Item(j).CellText, CellFont, SelTextBr, CSng(TextLeft) + 3.0!, CSng(Cell.Top) + 2.0!)
                    Else
                        Gr.DrawImage(Me.Icons(CInt(Me.Item(j).CellText)).Icn, New Rectangle(TextLeft + 3, Cell.Y, Me.MyBitMap.Width, Me.MyBitMap.Height), 0, 0, Me.MyBitMap.Width, Me.MyBitMap.Height, GraphicsUnit.Pixel, Me.Icons(CInt(Me.Item(j).CellText)).imAttr)
                    End If
                Next
                SelBr.Dispose()
                SelTextBr.Dispose()
                CellFont.Dispose()
                Gr.Dispose()
            End Sub
            ''' <summary>
            ''' Queues a repaint of the given line's cells so OnPaint draws them in normal colours
            ''' again. Invalidate only marks the areas; nothing is drawn here.
            ''' </summary>
            Private Sub SelClear(ByVal SelLine As Integer)
                ' With no selection (-1) and a first visible line of 0 or more, nothing is
                ' invalidated. The range check includes LastLineToDisplay.
                If SelLine >= Me.FirstLineToDisplay AndAlso SelLine <= Me.LastLineToDisplay Then
                    Dim j As Integer
                    Dim YCor As Integer
                    If Me.DisplayHeaders = True Then
                        YCor = 17
                    Else
                        YCor = 0
                    End If
                    ' Row top is counted the same way as in Selection.
                    For j = Me.FirstLineToDisplay To SelLine
                        If j <> Me.FirstLineToDisplay Then YCor = YCor + Me.Hgt
                    Next


                    Dim FirstDrawnItem As Integer = SelLine * (UBound(Me.Column) + 1)
                    Dim LastDrawnItem As Integer = SelLine * (UBound(Me.Column) + 1) + UBound(Me.Column)
                    For j = FirstDrawnItem To LastDrawnItem
                        If j <= UBound(Me.Item) Then
                            ' The invalidated areas use unshifted column positions.
                            Me.Invalidate(New Rectangle(Me.Column(Me.Item(j).ColumnIndex).ColumnLeft, YCor, Me.Column(Me.Item(j).ColumnIndex).ColumnWidth, Me.Hgt))
                        End If
                    Next
                End If
            End Sub

            ''' <summary>
            ''' While a column drag is active, moves the guide line to the pointer. Outside a drag
            ''' it only creates and disposes a Graphics.
            ''' </summary>
            Private Sub MyGrid_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
                Dim ColumnBrush As New SolidBrush(Color.Black)
                Dim gr As Graphics = Me.CreateGraphics
                If Me.DragColumn = True Then
                    ' Marks the old 2-pixel strip for repaint so the previous guide is erased,
                    ' then draws the new one at once.
                    Me.Invalidate(New Rectangle(Me.DragLine, 0, 2, Me.Height))
                    gr.FillRectangle(ColumnBrush, e.X, 0, 2, Me.Height)
                    Me.DragLine = e.X
                End If
                ColumnBrush.Dispose()
                gr.Dispose()
            End Sub
            ''' <summary>
            ''' Ends a column drag: sets the picked column's width from the guide position, moves
            ''' the columns after it, resizes the control and repaints it.
            ''' </summary>
            Private Sub MyGrid_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
                Dim i As Integer
                Dim TotalWidth As Integer = 1

                If Me.DragColumn = True Then
                    ' Width runs from the column's drawn left edge to the guide. Example:
                    ' ColumnLeft 100, LeftPad 0, release at x 160 gives 60. Nothing bounds the
                    ' result, so a release left of the column's start gives zero or a negative
                    ' width.
                    Me.Column(Me.PickedColumn).ColumnWidth = Me.DragLine - (Me.Column(Me.PickedColumn).ColumnLeft - Me.LeftPad)
                    ' Only columns to the right of the picked one change position.
                    For i = Me.PickedColumn + 1 To UBound(Me.Column)
                        Me.Column(i).ColumnLeft = Me.Column(i - 1).ColumnLeft + Me.Column(i - 1).ColumnWidth
                    Next
                    Me.DragColumn = False

                    For i = 0 To UBound(Me.Column)
                        TotalWidth = TotalWidth + Me.Column(i).ColumnWidth
                    Next
                    ' The control grows or shrinks to the table width plus 1 pixel, but never past
                    ' PreviousWidth, which the parent sets on resize.
                    If TotalWidth <= Me.PreviousWidth Then
                        Me.Width = TotalWidth
                    Else
                        Me.Width = Me.PreviousWidth
                    End If
                    ' A full repaint removes the guide line and redraws with the new widths.
                    Me.Invalidate(New Rectangle(0, 0, Me.Width, Me.Height))
                End If
            End Sub
            ''' <summary>
            ''' Resets the counters to zero. Array.Clear empties the contents but keeps each array's
            ''' length, so later Add calls grow from index 0 over old slots. Icons, SelectedLine and
            ''' the drag state are left unchanged. If an array was never allocated, the call on it
            ''' throws, and the Catch ends the method, leaving the arrays after it uncleared.
            ''' </summary>
            Public Sub ClearAllData()
                Try
                    Me.ColumnCount = 0
                    Me.ItemCount = 0
                    Me.LineIndex = 0
                    Me.Lines = 0
                    Me.yCor = 0
                    Array.Clear(Me.Column, Me.Column.GetLowerBound(0), Me.Column.Length)
                    Array.Clear(Me.Line, Me.Line.GetLowerBound(0), Me.Line.Length)
                    Array.Clear(Me.Item, Me.Item.GetLowerBound(0), Me.Item.Length)
                Catch ex As Exception

                End Try
            End Sub

        End Class


        ''' <summary>
        ''' Hosts one MyGrid with a vertical and a horizontal scrollbar. It turns scrollbar values
        ''' into the grid's visible line range and horizontal offset, passes data and colour
        ''' settings through, and re-raises line clicks in its own coordinates.
        ''' </summary>
        Public Class MySuperGrid
            Inherits System.Windows.Forms.Control

            ''' <summary>
            ''' Raised after each horizontal scroll and after each ColumnResize from the grid.
            ''' </summary>
            Public Event hscr_Change()
            Friend WithEvents MyVScr As System.Windows.Forms.VScrollBar
            Public Event LineClick(ByVal e As System.Windows.Forms.MouseEventArgs)
            Friend WithEvents MyHScr As System.Windows.Forms.HScrollBar
            Friend WithEvents MyNewGrid As CustomizedGrid.MyGrid
            ''' <summary>
            ''' Row height in pixels. Vertical scroll values, which are pixels, are divided by it to
            ''' get line numbers.
            ''' </summary>
            Dim LineHgt As Integer

            ''' <summary>
            ''' The raw vertical scroll value in pixels, boxed as Object.
            ''' </summary>
            ReadOnly Property vscr_position() As Object
                Get
                    Return Me.MyVScr.Value
                End Get
            End Property
            ''' <summary>
            ''' Passes through to the grid, so it needs a selected line in the same way.
            ''' </summary>
            ReadOnly Property LineDataIndex() As Integer
                Get
                    Return Me.MyNewGrid.LineDataIndex
                End Get
            End Property
            ''' <summary>
            ''' The setter only stores the number. Nothing is repainted until the next paint.
            ''' </summary>
            Property SLine() As Integer
                Get
                    Return Me.MyNewGrid.SelectedLine
                End Get
                Set(ByVal Value As Integer)
                    Me.MyNewGrid.SelectedLine = Value
                End Set
            End Property
            ''' <summary>
            ''' LineHgt must be set before InitializeComponent, which divides by it. A line height
            ''' of 0 makes the Double division give infinity and CInt throw an OverflowException.
            ''' </summary>
            Sub New(ByVal LineHeight As Integer)
                Me.LineHgt = LineHeight
                Me.InitializeComponent()
            End Sub
            Private Sub InitializeComponent()
                Me.MyNewGrid = New MyGrid(0, CInt(Me.Height / Me.LineHgt), Me.LineHgt)
                Me.MyVScr = New System.Windows.Forms.VScrollBar
                Me.MyHScr = New System.Windows.Forms.HScrollBar
            End Sub
            Private Sub MyVScr_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyVScr.ValueChanged
                ' The view range is counted in lines. With scroll value 45 and line height 15, the
                ' first line is 3. CInt rounds the quotient to the nearest integer, with halves
                ' going to the even number.
                Me.MyNewGrid.FirstLineToDisplay = CInt(Me.MyVScr.Value / Me.LineHgt)
                ' Example: Height 300, scroll value 45 and line height 15 give (300 + 45) / 15 =
                ' 23. Height here is the host's, which includes the scrollbar strip.
                Me.MyNewGrid.LastLineToDisplay = CInt((Me.Height + Me.MyVScr.Value) / Me.LineHgt)
                ' A full invalidate, because every row may move.
                Me.MyNewGrid.Invalidate()

            End Sub
            Private Sub MyHScr_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyHScr.ValueChanged
                ' The scroll value in pixels becomes the grid's horizontal offset directly.
                Me.MyNewGrid.LeftPad = Me.MyHScr.Value
                Me.MyNewGrid.Invalidate()
                RaiseEvent hscr_Change()
            End Sub
            ''' <summary>
            ''' The data calls pass straight to the grid without a repaint. New rows appear on the
            ''' next paint, for example after a scroll or resize.
            ''' </summary>
            Public Sub AddItem(ByVal Value As String, ByVal ColumnNum As Integer, ByVal LineNum As Integer, ByVal IsIcon As Boolean)
                Me.MyNewGrid.AddItem(Value, ColumnNum, LineNum, IsIcon)
            End Sub
            Public Sub AddColumn(ByVal Title As String, ByVal WidthValue As Integer)
                Me.MyNewGrid.AddColumn(Title, WidthValue)
            End Sub
            Public Sub AddLine(ByVal LineIndex As Integer, ByVal DataIndex As Integer)
                Me.MyNewGrid.AddLine(LineIndex, DataIndex)
            End Sub

            Public Sub AddIcon(ByVal Image As Bitmap)
                Me.MyNewGrid.AddIcon(Image)
            End Sub
            ''' <summary>
            ''' Lays out the child controls on every resize and resets the scroll ranges. Parent is
            ''' assigned here, so the children join the control on the first resize.
            ''' </summary>
            Private Sub MySuperGrid_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
                ' The grid is inset 1 pixel, leaving a 15-pixel strip on the right and bottom for
                ' the scrollbars.
                Me.MyNewGrid.Bounds = New Rectangle(1, 1, Me.Width - 16, Me.Height - 16)
                Me.MyNewGrid.Parent = Me
                Me.MyNewGrid.LastLineToDisplay = CInt((Me.Height + Me.MyVScr.Value) / Me.LineHgt)
                ' Caps how wide a column drag may make the grid.
                Me.MyNewGrid.PreviousWidth = Me.MyNewGrid.Width
                Me.MyVScr.Bounds = New Rectangle(Me.Width - 15, 0, 15, Me.Height)
                Me.MyVScr.Minimum = 0
                ' A first estimate from the grid's height. TableHeightResize replaces it on the
                ' next paint, based on the line count.
                Me.MyVScr.Maximum = Me.MyNewGrid.Height + (Me.LineHgt * 2)
                Me.MyVScr.SmallChange = Me.LineHgt
                ' One large step scrolls by the host's full height.
                Me.MyVScr.LargeChange = Me.Height
                Me.MyVScr.Parent = Me
                Me.MyHScr.Bounds = New Rectangle(0, Me.Height - 15, Me.Width - 14, 15)
                Me.MyHScr.Parent = Me
                Me.MyHScr.Minimum = 0
                Me.MyHScr.Maximum = Me.Width - 15
                Me.MyHScr.SmallChange = 10
                Me.MyHScr.LargeChange = Me.Width - 15
            End Sub
            ''' <summary>
            ''' The colour properties only store values in the grid. They show on its next paint.
            ''' </summary>
            Public Property LineColor() As Color
                Get
                    Return Me.MyNewGrid.MainColor
                End Get
                Set(ByVal Value As Color)
                    Me.MyNewGrid.MainColor = Value
                End Set
            End Property
            Public Property AlternateLineColor() As Color
                Get
                    Return Me.MyNewGrid.AltColor
                End Get
                Set(ByVal Value As Color)
                    Me.MyNewGrid.AltColor = Value
                End Set
            End Property
            Public Property SelColor() As Color
                Get
                    Return Me.MyNewGrid.SelColor
                End Get
                Set(ByVal Value As Color)
                    Me.MyNewGrid.SelColor = Value
                End Set
            End Property
            Public Property TextColor() As Color
                Get
                    Return Me.MyNewGrid.TextColor
                End Get
                Set(ByVal Value As Color)
                    Me.MyNewGrid.TextColor = Value
                End Set
            End Property
            Public Property SelTextColor() As Color
                Get
                    Return Me.MyNewGrid.SelTextColor
                End Get
                Set(ByVal Value As Color)
                    Me.MyNewGrid.SelTextColor = Value
                End Set
            End Property
            Default Public ReadOnly Property SelectedItemValue(ByVal iCol As Integer) As Object
                Get
                    Return Me.MyNewGrid.SelectedItemValue(iCol)
                End Get
            End Property
            ''' <summary>
            ''' Draws a 1-pixel black border around the host.
            ''' </summary>
            Private Sub MySuperGrid_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
                Dim MyPen As New Pen(Color.Black)
                e.Graphics.DrawRectangle(MyPen, 0, 0, Me.Width - 1, Me.Height - 1)
                MyPen.Dispose()
            End Sub
            ''' <summary>
            ''' Runs on every grid paint. If the table is narrower than the space beside the
            ''' vertical bar and is not scrolled, the horizontal bar hides and the grid grows to
            ''' fill the height. Otherwise the bar shows, ranges up to the table width, and the grid
            ''' leaves room for it. Example: width 400 gives room for 386 pixels, so a 500-pixel
            ''' table shows the bar.
            ''' </summary>
            Private Sub MyNewGrid_ColumnResize() Handles MyNewGrid.ColumnResize
                If Me.MyNewGrid.TableWidth < (Me.Width - 14) Then
                    If Me.MyNewGrid.LeftPad <= 0 Then
                        Me.MyHScr.Visible = False
                        Me.MyNewGrid.Height = Me.Height - 2
                    End If
                Else
                    Me.MyHScr.Maximum = Me.MyNewGrid.TableWidth
                    Me.MyHScr.Visible = True
                    Me.MyNewGrid.Height = Me.Height - 16
                End If
                RaiseEvent hscr_Change()
            End Sub
            Private Sub MyNewGrid_TableHeightResize() Handles MyNewGrid.TableHeightResize
                ' Allows two extra rows of scroll. Example: 40 lines of 15 pixels give a maximum
                ' of 600 + 30 = 630.
                Me.MyVScr.Maximum = (Me.MyNewGrid.Lines * Me.LineHgt) + (Me.LineHgt * 2)
                If Me.MyNewGrid.Lines * Me.LineHgt <= Me.Height - 2 Then


                End If
            End Sub
            ''' <summary>
            ''' Empties the grid and queues a repaint, then resets the visible range and the drag
            ''' width cap.
            ''' </summary>
            Public Sub Clear()
                Me.MyNewGrid.ClearAllData()
                Me.MyNewGrid.Invalidate()
                Me.MyNewGrid.LastLineToDisplay = CInt(Me.Height / Me.LineHgt)
                Me.MyNewGrid.PreviousWidth = Me.MyNewGrid.Width
                ' Setting Value raises ValueChanged only if the value was not already 0. When it
                ' fires, the handler also recomputes FirstLineToDisplay.
                Me.MyVScr.Value = 0
            End Sub

            Private Sub MyNewGrid_LineClick(ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyNewGrid.LineClick
                ' Shifts the grid-relative point by the grid's position and the host's own
                ' position, plus fixed offsets of 3 and 20. Example: e.X 50, grid Left 1 and host
                ' Left 10 give 64.
                Dim Eargs As New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 1, e.X + Me.MyNewGrid.Left + Me.Left + 3, e.Y + Me.MyNewGrid.Top + Me.Top + 20, 0)
                RaiseEvent LineClick(Eargs)
            End Sub

        End Class
    End Class
End Namespace

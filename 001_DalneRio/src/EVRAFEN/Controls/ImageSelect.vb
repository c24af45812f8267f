Option Strict On
Option Explicit On 

Imports System
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Windows.Forms

Namespace EVRAFEN.Controls
''' <summary>
''' Items and the selection are Shared, so every ImageSelect shows the same item list and the same
''' chosen item.
''' </summary>
Public Class ImageSelect
	Inherits System.Windows.Forms.Control

	'constants
	Private Shared ItemsCollection(0) As ImageItem            'array containing the items
	''' <summary>
	''' Counts the items added; Add grows the array to index ItemCount, which leaves one spare slot past the
	''' last item.
	''' </summary>
	Private Shared ItemCount As Integer
	Private Shared iSelectedIndex As Integer

	'variables
    Private iOpened As Boolean               'item Opened/Closed
    Private iImage As Bitmap

	'create a variable that will help to find the assembly
	Dim asm As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
	Dim imAttr As ImageAttributes 		'holds data imformations about our image

	Public Sub New(ByVal SelectedIndex As Integer)
		MyBase.New()
		' iSelectedIndex is Shared, so this sets the selection for every ImageSelect, not just
		' this one.
		iSelectedIndex = SelectedIndex
	End Sub

	Public Sub New()
		MyBase.New()
	End Sub

    Public Property Opened() As Boolean
        Get
            Return iOpened
        End Get
        Set(ByVal Value As Boolean)
            iOpened = Value
        End Set
    End Property

	'------------------------------------
	'our own custom OnPaint 
	Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
		Dim gr As Graphics = e.Graphics
		Dim pen As New Pen(Color.Gray) 	'for the border
		Dim brush As New SolidBrush(Color.Silver)   'for background-color
		Dim brushtext As New SolidBrush(Color.Black) 	'for text-color
        Dim i As Integer, x As Integer, y As Integer

		'----------- the item is closed, show only a small button

        If Not Me.Opened Then
            'sets the bounds
            Me.Size = New System.Drawing.Size(41, 21)

            'Find the selected item
            iImage = Nothing
            For i = 0 To UBound(ItemsCollection, 1) - 1
                ' SelectedIndex holds an item ID, not an array position, so the match is by ID. The
                ' spare slot is skipped, as in the opened grid; with no match no image is drawn.
                If ItemsCollection(i).ID = Items.SelectedIndex Then
                    iImage = ItemsCollection(i).Image
                End If
            Next

            '(first draw the backgournd, then other objects,
            'after all text, and last the image)
            gr.FillRectangle(brush, 0, 0, 40, 20) 	'the background
            gr.DrawRectangle(pen, 0, 0, 20, 20)		'1st border
            gr.DrawRectangle(pen, 20, 0, 20, 20)  	'2nd border
            Using fnt As New Font("Microsoft Sans Serif", 7, FontStyle.Bold)
                gr.DrawString("...", fnt, brushText, 22, 2) 'text
            End Using

            If iImage IsNot Nothing Then
                'get image
                imAttr = New ImageAttributes
                ' The colour of the top-left pixel is keyed out, so that colour becomes transparent
                ' everywhere in the icon.
                imAttr.SetColorKey(iImage.GetPixel(0, 0), iImage.GetPixel(0, 0)) 'get transparent color

                'finally, draw the image to the screen
                gr.DrawImage(iImage, New Rectangle(2, 2, 16, 16), 0, 0, 16, 16, GraphicsUnit.Pixel, imAttr)
                imAttr.Dispose()
            End If

            '--------------------------- the Item is Opened
        Else
            Me.Size = New System.Drawing.Size(107, 107)

            'draw the background
            gr.FillRectangle(brush, 0, 0, 106, 106)

            'draw borders
            'Horizontal lines
            y = 0
            ' Each cell is 20 pixels plus a 1 pixel line, so lines fall every 21 pixels: 0, 21,
            ' 42, 63, 84, 105, giving five rows.
            Do
                gr.DrawLine(pen, 0, y, 105, y)
                y += 20
                y += 1
            Loop Until y > 120

            'Vertical lines
            x = 0
            ' Same 21 pixel step as the rows, giving five columns.
            Do
                gr.DrawLine(pen, x, 0, x, 105)
                x += 20
                x += 1
            Loop Until x > 120

            'Draw Image
            x = 3
            y = 3
            ' Stops at UBound - 1 to skip the spare slot Add leaves at the end.
            For i = 0 To UBound(ItemsCollection, 1) - 1
                'Transparency
                iImage = ItemsCollection(i).Image
                imAttr = New ImageAttributes
                imAttr.SetColorKey(iImage.GetPixel(0, 0), iImage.GetPixel(0, 0)) 'get transparent color

                gr.DrawImage(iImage, New Rectangle(x, y, 15, 15), 0, 0, 15, 15, GraphicsUnit.Pixel, imAttr)
                imAttr.Dispose()

                ' break back to left column when past the last column
                x = x + 21
                ' Icons start at x = 3, 24, 45, 66, 87; the next one, 108, passes 98 and wraps, so
                ' each row holds five icons.
                If x > 98 Then
                    x = 3
                    y += 20 + 1
                End If

            Next
        End If

		'----------------- cleaning up
		pen.Dispose()
		brush.Dispose()
		brushText.Dispose()
	End Sub

	Protected Overrides Sub OnMouseDown( _
	ByVal e As System.Windows.Forms.MouseEventArgs)

		Dim i As Integer                            'array-index
		' Hit cells start at 1 and step by 21 like OnPaint, so cell i here is the cell where item
		' i was drawn.
		Dim x As Integer = 1                        'x coordinates
		Dim y As Integer = 1                        '-----//-------- y ; compare with those of OnPaint SUB
		Dim gr As Graphics    'Graphics-Object
		Dim brush As New SolidBrush(Color.LightBlue) 'for background-color
		'-----------

		'get graphics
		gr = Me.CreateGraphics

        If Opened Then
            For i = 0 To UBound(ItemsCollection, 1) - 1
                Dim Cell As New Rectangle(x, y, 20, 20)
                If Cell.Contains(e.X, e.Y) Then
                    '1. If you move to an item, you are clicking on, draw a rectangle
                    gr.FillRectangle(brush, Cell)

                    'Get image and draw it on
                    iImage = ItemsCollection(i).Image 			'get image from the collection

                    'Transperancy
                    imAttr = New ImageAttributes
                    imAttr.SetColorKey(iImage.GetPixel(0, 0), iImage.GetPixel(0, 0)) 'get transparent color                    

                    'If you click on the item IMAGE, highlight it and draw it on.
                    gr.DrawImage(iImage, _
                     New Rectangle(x, y, 15, 15), 0, 0, 15, 15, GraphicsUnit.Pixel, imAttr)
                    imAttr.Dispose()

                    '2. Selected Item in the text area
                    'So we get from the collection with its index, the value added into our text-field                                 
                    Items.SelectedIndex = ItemsCollection(i).ID 	'set index					

                    ' Leaves without Invalidate; OnMouseUp repaints once Opened is False, which
                    ' shrinks the control back to the button.
                    Opened = False 	'We are clicking inside of the item ; so we want to close it
                    gr.Dispose()
                    brush.Dispose()
                    Exit Sub
                End If
                x = x + 21
                If x > 98 Then x = 1 : y = y + 21
            Next
        Else 'If the item IS NOT Opened
            ' A click on the closed button opens the grid; a click on a grid line or an empty area
            ' leaves the grid open and only repaints.
            Opened = True
        End If
        gr.Dispose()
        brush.Dispose()
        Invalidate()

    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Only repaints after a close, because opening was already invalidated in OnMouseDown.
        If Not Opened Then Invalidate()
    End Sub

    'This class is entirely static.  i.e. objects cannot be created for this class.
    'It must be called as follows:  ImageSelect.items.index
    Public Class Items

        Private NewItem As Item

        'constructor
        Public Sub New()

        End Sub

        '------------ adding a new item
        Public Shared Sub Add(ByVal Item As Item)
            ' The count is raised first, so ReDim Preserve to index ItemCount leaves slot
            ' ItemCount - 1 for the new item. After three adds the array holds indexes 0 to 3.
            ItemCount += 1
            ReDim Preserve ItemsCollection(ItemCount)
            ItemsCollection(ItemCount - 1).ID = Item.ID
            ItemsCollection(ItemCount - 1).Image = Item.Image
        End Sub

        '------------ get the SlectedIndex
        Public Shared Property SelectedIndex() As Integer
            Get
                Return iSelectedIndex
            End Get
            Set(ByVal Value As Integer)
                iSelectedIndex = Value
            End Set
        End Property

        '---------- cleaning up
        Public Shared Sub Clear()
            Try
                ' Resetting the count makes the next Add start again at slot 0, and the array keeps
                ' only the spare slot, so nothing cleared is painted.
                ItemCount = 0
                ReDim ItemsCollection(0)
            Catch ex As Exception

            End Try
        End Sub
    End Class

    Public Class Item 		'this is my array of the collection
        'constants
        Private ItemID As Integer
        Private ItemImage As Bitmap

        Public Sub New(ByVal ID As Integer, ByVal Image As Bitmap)
            Me.ItemID = ID
            Me.ItemImage = Image

        End Sub

        Public Property ID() As Integer
            Get
                Return ItemID
            End Get
            Set(ByVal Value As Integer)
                ItemID = Value
            End Set
        End Property

        Public Property Image() As Bitmap
            Get
                Return ItemImage
            End Get
            Set(ByVal Value As Bitmap)
                ItemImage = Value
            End Set
        End Property

    End Class
End Class
End Namespace

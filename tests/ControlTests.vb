Imports System.Drawing
Imports DalneRio.EVRAFEN.Controls

' The controls library's own rules, on controls made as the program makes them.
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class ControlTests
    Private Shared Sub Paint(ByVal target As Control)
        Using picture As New Bitmap(240, 240), gr As Graphics = Graphics.FromImage(picture)
            Dim paintEvent As New PaintEventArgs(gr, New Rectangle(0, 0, 240, 240))
            GetType(Control).GetMethod("OnPaint", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(target, New Object() {paintEvent})
        End Using
    End Sub

    Private Shared Function Member(ByVal target As Object, ByVal name As String) As Object
        Return target.GetType().GetProperty(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(target)
    End Function

    <Test>
    Public Sub TheGridShowsTheLinesOfItsScrollPosition()
        Using host As New Form()
            Dim grid As New CustomizedGrid.MySuperGrid(15)
            grid.Bounds = New Rectangle(0, 40, 240, 150)
            grid.Parent = host
            grid.AddColumn("Day", 60)
            For line As Integer = 0 To 29
                grid.AddLine(line, line)
                grid.AddItem("Line " & line, 0, line, False)
            Next
            Dim inner As Control = DirectCast(Member(grid, "MyNewGrid"), Control)
            Dim bar As VScrollBar = DirectCast(Member(grid, "MyVScr"), VScrollBar)
            Paint(inner)
            ' Scrolled by three lines of 15, wherever the grid stands on its parent.
            bar.Value = 45
            Assert.That(GetField(inner, "FirstLineToDisplay"), [Is].EqualTo(3))
            Assert.That(GetField(inner, "LastLineToDisplay"), [Is].EqualTo(13))
            ' A resize keeps the scrolled view.
            bar.Value = 15
            grid.Height = 157
            Assert.That(GetField(inner, "FirstLineToDisplay"), [Is].EqualTo(1))
            Assert.That(GetField(inner, "LastLineToDisplay"), [Is].EqualTo(11))
            ' A view that starts past the last line paints an empty grid.
            SetField(inner, "FirstLineToDisplay", 40)
            SetField(inner, "LastLineToDisplay", 46)
            Paint(inner)
        End Using
    End Sub

    <Test>
    Public Sub TheClosedIconSelectorPaintsWhateverIsSelected()
        Dim selector As New ImageSelect(1)
        Try
            ImageSelect.Items.Clear()
            ' No items yet.
            Paint(selector)
            ImageSelect.Items.Add(New ImageSelect.Item(1, New Bitmap(16, 16)))
            ImageSelect.Items.Add(New ImageSelect.Item(2, New Bitmap(16, 16)))
            Paint(selector)
            ' No item has the selected number.
            ImageSelect.Items.SelectedIndex = 0
            Paint(selector)
            ImageSelect.Items.SelectedIndex = 7
            Paint(selector)
            ' Cleared, then painted open before new items come.
            ImageSelect.Items.Clear()
            selector.Opened = True
            Paint(selector)
        Finally
            selector.Dispose()
        End Try
    End Sub

    <Test>
    Public Sub TheSumBoxTakesAPointFirstAndKeepsTextSetInCode()
        Using box As New NumericTextBox()
            Dim press As Reflection.MethodInfo = GetType(NumericTextBox).GetMethod("OnKeyPress", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            For Each key As Char In ".5"
                press.Invoke(box, New Object() {New KeyPressEventArgs(key)})
            Next
            Assert.That(box.Text, [Is].EqualTo("0.50"))
            ' An edit form shows a stored sum; the point then starts its decimals, and Delete
            ' keeps it.
            box.DecimalPart = False
            box.Text = "2.00"
            For Each key As Char In ".3"
                press.Invoke(box, New Object() {New KeyPressEventArgs(key)})
            Next
            Assert.That(box.Text, [Is].EqualTo("2.30"))
            box.Text = "7.00"
            Run(box, "NumericTextBox_KeyDown", box, New KeyEventArgs(Keys.Delete))
            box.Text = "7.0"
            Assert.That(box.Text, [Is].EqualTo("7.00"))
        End Using
    End Sub
End Class

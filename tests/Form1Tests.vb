Imports System.IO
Imports System.Resources
Imports Microsoft.Win32
Imports Xunit

' Drives the real Form1 on a registry of the test's own, as a user clicks it.
Public Class Form1Tests
    ''' <summary>
    ''' Each test interface is a subkey of this path, named by its GUID text and holding EnableDHCP,
    ''' its address value and, once set, TcpAckFrequency.
    ''' </summary>
    Private Const Interfaces As String = "SYSTEM\CurrentControlSet\Services\Tcpip\Parameters\Interfaces\"
    ''' <summary>
    ''' Only interfaces with a Connection\Name under this path appear in the form, so of the three
    ''' added interfaces the list shows two.
    ''' </summary>
    Private Const Network As String = "SYSTEM\CurrentControlSet\Control\Network\{4D36E972-E325-11CE-BFC1-08002BE10318}\"
    ''' <summary>
    ''' Built from the form's own resource string, so the expected text of an unset frequency
    ''' follows whatever text the form shows.
    ''' </summary>
    Private Shared ReadOnly NotSet As String =
        "2(" & New ResourceManager("TcpAckAccelerater.Resources", GetType(Form1).Assembly).GetString("strNotSet") & ")"

    ''' <summary>
    ''' A shared constructor runs once, before the first test instance, so every test in the run
    ''' uses the same fresh temporary registry.
    ''' </summary>
    Shared Sub New()
        ' Mono reads MONO_REGISTRY_PATH once, when the registry is first used.
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()))
    End Sub

    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test starts from the same three
    ''' interfaces; False keeps the delete from failing when SYSTEM is absent.
    ''' </summary>
    Public Sub New()
        Registry.LocalMachine.DeleteSubKeyTree("SYSTEM", False)
        AddInterface("{static}", "LAN", 0, "IPAddress", New String() {"192.0.2.1", "192.0.2.2"})
        AddInterface("{dhcp}", "WLAN", 1, "DhcpIPAddress", "192.0.2.9")
        ' Without a name, this interface gets no row, so AssertEveryInterface never checks it.
        AddInterface("{unnamed}", Nothing, 0, "IPAddress", New String() {"0.0.0.0"})
    End Sub

    <Fact>
    Public Sub ListsEachNamedInterfaceWithItsAddressAndFrequency()
        ' Only the DHCP interface gets a value, so the static row must show the NotSet text.
        SetFrequency("{dhcp}", 1)
        Using form As New Form1()
            Dim list = Rows(form)
            Assert.Equal(2, list.Count)
            ' Columns run name, address, frequency, GUID; the two static addresses are joined with
            ' " / ".
            Assert.Equal({"LAN", "192.0.2.1 / 192.0.2.2", NotSet, "{static}"}, Texts(list("{static}")))
            ' With EnableDHCP set to 1, the address comes from DhcpIPAddress and gets "(DHCP)"
            ' appended.
            Assert.Equal({"WLAN", "192.0.2.9(DHCP)", "1", "{dhcp}"}, Texts(list("{dhcp}")))
        End Using
    End Sub

    <Fact>
    Public Sub OptimizeSetsOneOnTheSelectedInterfaceOnly()
        Using form As New Form1()
            form.Show()
            Rows(form)("{static}").Selected = True
            ' A lone "OK" shows that no confirmation was asked while a row was selected.
            Assert.Equal({"OK"}, Press(form, "Button1"))
            AssertInterface(Rows(form)("{static}"), 1, "1")
            ' Nothing means the registry holds no TcpAckFrequency value for this interface at all.
            AssertInterface(Rows(form)("{dhcp}"), Nothing, NotSet)
        End Using
    End Sub

    <Fact>
    Public Sub RestoreRemovesTheValueOfTheSelectedInterfaceOnly()
        ' Both interfaces start with a value, so the test can tell which one Restore removed.
        SetFrequency("{static}", 1)
        SetFrequency("{dhcp}", 1)
        Using form As New Form1()
            form.Show()
            Rows(form)("{static}").Selected = True
            Assert.Equal({"OK"}, Press(form, "btnDelete"))
            AssertInterface(Rows(form)("{static}"), Nothing, NotSet)
            AssertInterface(Rows(form)("{dhcp}"), 1, "1")
        End Using
    End Sub

    <Fact>
    Public Sub WithNothingSelectedEachButtonAsksBeforeActingOnAll()
        Using form As New Form1()
            form.Show()
            ' Answering No closes the only box, and no interface changes.
            Assert.Equal({"No"}, Press(form, "Button1", "No"))
            AssertEveryInterface(form, Nothing, NotSet)
            ' Yes to the confirmation is followed by a result box answered with OK.
            Assert.Equal({"Yes", "OK"}, Press(form, "Button1", "Yes"))
            AssertEveryInterface(form, 1, "1")

            ' Clearing any selection left after the first action makes btnDelete take the
            ' all-interfaces path too.
            DirectCast(form.Controls("ListView1"), ListView).SelectedItems.Clear()
            Assert.Equal({"No"}, Press(form, "btnDelete", "No"))
            AssertEveryInterface(form, 1, "1")
            Assert.Equal({"Yes", "OK"}, Press(form, "btnDelete", "Yes"))
            AssertEveryInterface(form, Nothing, NotSet)
        End Using
    End Sub

    <Fact>
    Public Sub ASingleInterfaceIsSelectedSoOptimizeActsWithoutAsking()
        Registry.LocalMachine.DeleteSubKeyTree(Interfaces & "{dhcp}")
        Using form As New Form1()
            form.Show()
            ' The answer is "No", so a confirmation box would show up as "No"; a lone "OK" shows
            ' that none was asked.
            Assert.Equal({"OK"}, Press(form, "Button1", "No"))
            AssertEveryInterface(form, 1, "1")
        End Using
    End Sub

    ''' <summary>
    ''' ip is an Object so that SetValue stores a string array as a multi-string and a single string
    ''' as a string; enableDhcp is stored as a DWORD.
    ''' </summary>
    Private Shared Sub AddInterface(guid As String, name As String, enableDhcp As Integer, ipName As String, ip As Object)
        Using key = Registry.LocalMachine.CreateSubKey(Interfaces & guid)
            key.SetValue("EnableDHCP", enableDhcp)
            key.SetValue(ipName, ip)
        End Using
        If name IsNot Nothing Then
            Using key = Registry.LocalMachine.CreateSubKey(Network & guid & "\Connection")
                key.SetValue("Name", name)
            End Using
        End If
    End Sub

    Private Shared Sub SetFrequency(guid As String, value As Integer)
        Using key = Registry.LocalMachine.OpenSubKey(Interfaces & guid, True)
            key.SetValue("TcpAckFrequency", value)
        End Using
    End Sub

    Private Shared Function Frequency(guid As String) As Object
        Using key = Registry.LocalMachine.OpenSubKey(Interfaces & guid)
            ' GetValue returns Nothing when the value is absent, which AssertInterface compares
            ' against.
            Return key.GetValue("TcpAckFrequency")
        End Using
    End Function

    ' The form's rows by their GUID column.
    Private Shared Function Rows(form As Form) As Dictionary(Of String, ListViewItem)
        Return DirectCast(form.Controls("ListView1"), ListView).Items.Cast(Of ListViewItem)().ToDictionary(Function(row) row.SubItems(3).Text)
    End Function

    Private Shared Function Texts(row As ListViewItem) As String()
        ' SubItems starts with the item itself, so the first text is the name column.
        Return row.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(cell) cell.Text).ToArray()
    End Function

    Private Shared Sub AssertEveryInterface(form As Form, value As Object, text As String)
        For Each row In Rows(form).Values
            AssertInterface(row, value, text)
        Next
    End Sub

    ' The row's interface has the value in the registry and the text in its TcpAckFrequency column.
    Private Shared Sub AssertInterface(row As ListViewItem, value As Object, text As String)
        Assert.Equal(value, Frequency(row.SubItems(3).Text))
        Assert.Equal(text, row.SubItems(2).Text)
    End Sub

    ' Clicks the form's button; each message box it opens is answered with the given button, or
    ' with OK where it has none such. Returns the texts of the buttons clicked.
    Private Shared Function Press(form As Form, button As String, Optional answer As String = "OK") As String()
        Dim clicked As New List(Of String)
        ' The timer ticks on the UI thread while PerformClick is blocked in a modal message box,
        ' so it can answer that box.
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick,
                Sub()
                    For Each dialog As Form In Application.OpenForms
                        Dim buttons = dialog.Controls.OfType(Of Button)().ToList()
                        ' Falls back to OK when the box has no button with the answer text; a
                        ' dialog with neither is left alone.
                        Dim choice = If(buttons.Find(Function(b) b.Text = answer), buttons.Find(Function(b) b.Text = "OK"))
                        ' Skips the form under test and any hidden forms.
                        If dialog IsNot form AndAlso dialog.Visible AndAlso choice IsNot Nothing Then
                            clicked.Add(choice.Text)
                            choice.PerformClick()
                            ' One click per tick, because closing a dialog changes OpenForms
                            ' during the loop; a following box is answered on a later tick.
                            Return
                        End If
                    Next
                End Sub
            timer.Start()
            ' Returns only after every box the click opened has been answered.
            DirectCast(form.Controls(button), Button).PerformClick()
        End Using
        Return clicked.ToArray()
    End Function
End Class

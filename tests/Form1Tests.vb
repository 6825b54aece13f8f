Imports System.IO
Imports System.Resources
Imports Microsoft.Win32
Imports Xunit

' Drives the real Form1 on a registry of the test's own.
Public Class Form1Tests
    Private Const Interfaces As String = "SYSTEM\CurrentControlSet\Services\Tcpip\Parameters\Interfaces\"
    Private Const Network As String = "SYSTEM\CurrentControlSet\Control\Network\{4D36E972-E325-11CE-BFC1-08002BE10318}\"
    Private Shared ReadOnly NotSet As String =
        "2(" & New ResourceManager("TcpAckAccelerater.Resources", GetType(Form1).Assembly).GetString("strNotSet") & ")"

    Shared Sub New()
        ' Mono reads MONO_REGISTRY_PATH once, when the registry is first used.
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()))
    End Sub

    Public Sub New()
        Registry.LocalMachine.DeleteSubKeyTree("SYSTEM", False)
        AddInterface("{static}", "LAN", 0, "IPAddress", New String() {"192.0.2.1", "192.0.2.2"})
        AddInterface("{dhcp}", "WLAN", 1, "DhcpIPAddress", "192.0.2.9")
        AddInterface("{unnamed}", Nothing, 0, "IPAddress", New String() {"0.0.0.0"})
    End Sub

    <Fact>
    Public Sub ListsEachNamedInterfaceWithItsAddressAndFrequency()
        SetFrequency("{dhcp}", 1)
        Using form As New Form1()
            Dim list = Rows(form)
            Assert.Equal(2, list.Count)
            Assert.Equal({"LAN", "192.0.2.1 / 192.0.2.2", NotSet, "{static}"}, Texts(list("{static}")))
            Assert.Equal({"WLAN", "192.0.2.9(DHCP)", "1", "{dhcp}"}, Texts(list("{dhcp}")))
        End Using
    End Sub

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

    ' The form's rows by their GUID column.
    Private Shared Function Rows(form As Form) As Dictionary(Of String, ListViewItem)
        Return DirectCast(form.Controls("ListView1"), ListView).Items.Cast(Of ListViewItem)().ToDictionary(Function(row) row.SubItems(3).Text)
    End Function

    Private Shared Function Texts(row As ListViewItem) As String()
        Return row.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(cell) cell.Text).ToArray()
    End Function
End Class

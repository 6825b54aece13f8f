' Lists each TCP/IP interface found in the registry and lets the user set or remove its
' TcpAckFrequency value. The constructor walks the adapter GUIDs under Tcpip\Parameters\Interfaces
' and reads their address and TcpAckFrequency values. It then looks under Control\Network for the
' matching connection name and adds one ListView row per named adapter. Both button handlers read
' the adapter GUID back from column 3 of the selected rows, write the registry, and update column
' 2 in place.
Imports Microsoft.Win32

Public Class Form1

    Public Sub New()

        ' この呼び出しはデザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        Dim adapterGuids() As String
        Dim adapterGuid As Object
        Dim iKey As Microsoft.Win32.RegistryKey
        Dim subKeys() As String
        Dim connectionName As Object
        Dim classGuid As Object
        Dim nicKey As String
        Dim lvItem As New ListViewItem
        Dim key As Microsoft.Win32.RegistryKey
        Dim networkKey As Microsoft.Win32.RegistryKey
        Dim enableDHCP As Object
        Dim ip() As String = Nothing
        Dim ipString As String
        Dim ipData As Object
        Dim TcpAckFrequency As Object


        ' This key stays open for the whole loop and is closed after it. Each subkey name is an
        ' adapter GUID, used both to read TCP/IP values and to find the connection name.
        key = Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services\Tcpip\Parameters\Interfaces", False)
        'サブキーの名前を配列で取得する
        adapterGuids = key.GetSubKeyNames()
        '指定されたサブキーを開く
        For Each adapterGuid In adapterGuids
            iKey = Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services\Tcpip\Parameters\Interfaces\" & adapterGuid, False)


            'その他の値を取得する
            If Not IsNothing(iKey) Then
                '静的アドレスを使用するどうか
                enableDHCP = iKey.GetValue("EnableDHCP")
                ' A missing EnableDHCP value is treated as 0, so the static address branch is
                ' taken.
                If IsNothing(enableDHCP) Then
                    enableDHCP = 0
                End If

                'IPアドレス取得
                If enableDHCP = 0 Then
                    ' IPAddress is read as a multi-string array. For example, values A and B
                    ' become "A / B". The separator is skipped for the first element because
                    ' ipString is still empty.
                    ip = CType(iKey.GetValue("IPAddress"), String())
                    If IsNothing(ip) Then
                        ipString = ""
                    Else
                        ipString = ""
                        For Each ipData In ip
                            If ipString = "" Then
                                ipString = ipString & CStr(ipData)
                            Else
                                ipString = ipString & " / " & CStr(ipData)
                            End If
                        Next
                    End If
                Else
                    ' In the DHCP branch the leased address is shown with "(DHCP)" appended.
                    ipString = CStr(iKey.GetValue("DhcpIPAddress")) & "(DHCP)"
                End If

                TcpAckFrequency = iKey.GetValue("TcpAckFrequency")
                If IsNothing(TcpAckFrequency) Then
                    ' When the value is absent, the column shows "2(" plus the not-set resource
                    ' text. btnDelete writes the same text after removing the value.
                    TcpAckFrequency = "2(" & My.Resources.strNotSet & ")"
                End If

                '閉じる
                iKey.Close()
            End If


            '"SYSTEM\CurrentControlSet\Control\Network"とその配下のサブキーを開く
            networkKey = Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Control\Network", False)
            '指定されたサブキー配下に"Connection"キーがあるかチェック
            subKeys = networkKey.GetSubKeyNames()
            If Not IsNothing(networkKey) Then
                'keyを閉じる
                networkKey.Close()
            End If
            ' Each subkey of Control\Network is tried as a class GUID. The first one holding a
            ' Connection key with a non-empty Name for this adapter supplies the row, and Exit For
            ' limits it to one row per adapter. Adapters without a named connection get no row.
            For Each classGuid In subKeys
                nicKey = "SYSTEM\CurrentControlSet\Control\Network\" & classGuid & "\" & adapterGuid & "\Connection"
                iKey = Registry.LocalMachine.OpenSubKey(nicKey, False)
                If Not IsNothing(iKey) Then
                    connectionName = DirectCast(iKey.GetValue("Name"), String)
                    'keyを閉じる
                    iKey.Close()
                Else
                    connectionName = ""
                End If

                If connectionName <> "" Then
                    '画面に表示を行う。
                    lvItem = New ListViewItem
                    lvItem.Text = CStr(connectionName)
                    lvItem.SubItems.Add(ipString)
                    ' The column order is name, IP, TcpAckFrequency, GUID. Both button handlers
                    ' depend on indexes 2 and 3.
                    lvItem.SubItems.Add(TcpAckFrequency)
                    lvItem.SubItems.Add(adapterGuid)

                    Me.ListView1.Items.Add(lvItem)
                    Exit For
                End If
            Next
        Next

        If Not IsNothing(key) Then
            key.Close()
        End If

        ' A lone row is preselected so the buttons act on it without the no-selection prompt.
        If Me.ListView1.Items.Count = 1 Then
            Me.ListView1.Items(0).Selected = True
        End If

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim lineNo As Integer
        Dim regKey As RegistryKey
        Dim guid As Object
        Dim ans As Integer

        ' With nothing selected, answering Yes selects every row, so the loop below applies to all
        ' adapters.
        If ListView1.SelectedItems.Count = 0 Then
            '選択がされていない場合
            ans = MsgBox(My.Resources.strNotSelect & vbCrLf & My.Resources.strOptimize, MsgBoxStyle.YesNo Or MsgBoxStyle.Question)
            If ans = MsgBoxResult.No Then
                Exit Sub
            Else
                For lineNo = 0 To Me.ListView1.Items.Count - 1
                    Me.ListView1.Items(lineNo).Selected = True
                Next
            End If
        End If

        For lineNo = 0 To Me.ListView1.SelectedItems.Count - 1
            guid = Me.ListView1.SelectedItems(lineNo).SubItems.Item(3).Text
            ' The key is opened writable, which requires write access to HKEY_LOCAL_MACHINE.
            regKey = Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services\Tcpip\Parameters\Interfaces\" & guid, True)
            ' An Integer passed to SetValue is stored as a DWORD, here 1.
            regKey.SetValue("TcpAckFrequency", 1)
            regKey.Close()
            ' The displayed column is updated directly rather than reread from the registry.
            Me.ListView1.SelectedItems(lineNo).SubItems.Item(2).Text = "1"
        Next

        MsgBox(My.Resources.strComplete & vbCrLf & My.Resources.strReboot)

    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        Dim lineNo As Integer
        Dim regKey As RegistryKey
        Dim guid As Object
        Dim ans As Integer

        If ListView1.SelectedItems.Count = 0 Then
            '選択がされていない場合
            ans = MsgBox(My.Resources.strNotSelect & vbCrLf & My.Resources.strInitialize, MsgBoxStyle.YesNo Or MsgBoxStyle.Question)
            If ans = MsgBoxResult.No Then
                Exit Sub
            Else
                For lineNo = 0 To Me.ListView1.Items.Count - 1
                    Me.ListView1.Items(lineNo).Selected = True
                Next
            End If
        End If

        For lineNo = 0 To Me.ListView1.SelectedItems.Count - 1
            guid = Me.ListView1.SelectedItems(lineNo).SubItems.Item(3).Text
            regKey = Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services\Tcpip\Parameters\Interfaces\" & guid, True)
            ' With throwOnMissingValue set to False, deleting a value that is already absent
            ' raises no error.
            regKey.DeleteValue("TcpAckFrequency", False)
            regKey.Close()
            ' The cell shows the same not-set text the constructor uses for a missing value.
            Me.ListView1.SelectedItems(lineNo).SubItems.Item(2).Text = "2(" & My.Resources.strNotSet & ")"
        Next

        ' The completion message includes the resource text asking for a restart.
        MsgBox(My.Resources.strComplete & vbCrLf & My.Resources.strReboot)
    End Sub
End Class

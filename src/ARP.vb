' Reads the IPv4 ARP cache through the IP Helper API, turns each row into an IP/MAC pair and then
' flushes the cache. List calls GetIpNetTable twice: first to learn the buffer size, then to fill
' an unmanaged buffer of that size. That buffer holds a 32-bit row count followed by fixed-size
' MIB_IPNETROW records, read one by one at a fixed stride. The buffer is freed, and then
' FlushIpNetTable is called for every index from 0 up to the interface count minus one.
Imports System.Runtime.InteropServices
Imports System.Text
Imports System
Imports System.Net

Public Class ARP

    Private Const MAXLEN_PHYSADDR As Integer = 8
    Private Const ERROR_INSUFFICIENT_BUFFER As Integer = 122

    <DllImport("Iphlpapi", SetLastError:=True, CharSet:=CharSet.Ansi)>
    Shared Function GetIpNetTable(ByVal pIpNetTable As IntPtr, ByRef pdwSize As Integer, ByVal bOrder As Boolean) As Integer
    End Function
    <DllImport("Iphlpapi", SetLastError:=True, CharSet:=CharSet.Ansi)>
    Shared Function FlushIpNetTable(ByVal dwIfIndex As Integer) As Integer
    End Function
    <DllImport("Iphlpapi", SetLastError:=True, CharSet:=CharSet.Ansi)>
    Shared Function GetNumberOfInterfaces(ByRef pdwNumIf As Integer) As Integer
    End Function
    ''' <summary>
    ''' Fields follow the native row order. The fixed 8-byte address array gives every marshaled row
    ''' the same size, 4+4+8+4+4 = 24 bytes, which the stride arithmetic below relies on.
    ''' </summary>
    Private Structure MIB_IPNETROW
        Public dwIndex As UInt32
        Public dwPhysAddrLen As UInt32
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=MAXLEN_PHYSADDR)>
        Public mac() As Byte
        Public dwAddr As UInt32
        Public dwType As UInt32
    End Structure


    Shared Function List() As List(Of Arp)
        Dim dwSize, retVal As Integer
        Dim index As Integer
        Dim nInterfaces As Integer
        Dim pTable As IntPtr = IntPtr.Zero
        Dim col As New List(Of Arp)
        ' With a null buffer the call fills in nothing and only writes the required byte count
        ' into dwSize.
        retVal = GetIpNetTable(IntPtr.Zero, dwSize, 0)
        Dim nRows As Integer
        pTable = Marshal.AllocCoTaskMem(dwSize)
        retVal = GetIpNetTable(pTable, dwSize, 0)
        ' On any non-zero result no rows are read, and the returned list stays empty.
        If (retVal = 0) Then
            nRows = Marshal.ReadInt32(pTable)
            ' Rows start after the 4-byte entry count, so row k is read at pTable + 4 + k * 24.
            Dim rowPtr As IntPtr = New IntPtr(pTable.ToInt64 + Marshal.SizeOf(GetType(UInt32)))
            For index = 0 To nRows - 1
                Dim poRow As MIB_IPNETROW = DirectCast(Marshal.PtrToStructure(New IntPtr(rowPtr.ToInt64 + (index * Marshal.SizeOf(GetType(MIB_IPNETROW)))), GetType(MIB_IPNETROW)), MIB_IPNETROW)
                Try
                    Dim IP As String = New System.Net.IPAddress(poRow.dwAddr).ToString
                    Dim hexaDecimalMacAddress As New StringBuilder("")
                    If (Not poRow.mac Is Nothing) Then
                        ' Only the dwPhysAddrLen bytes of the address (six for Ethernet).
                        For cpt = 0 To poRow.dwPhysAddrLen - 1
                            hexaDecimalMacAddress.Append(poRow.mac(cpt).ToString("X2"))
                        Next
                    End If
                    ' If any step for a row throws, only that row is skipped and the loop goes on.
                    col.Add(New Arp With {.IP = IP, .MAC = ClassAliveIPAddress.MACFormat(hexaDecimalMacAddress.ToString)})
                Catch ex As Exception
                End Try
            Next
        End If
        'Finally, free the allocated memory
        Marshal.FreeCoTaskMem(pTable)
        ' The return code is ignored. If the call fails, nInterfaces stays 0 and nothing is
        ' flushed.
        GetNumberOfInterfaces(nInterfaces)
        If (nInterfaces > 0) Then
            For index = 0 To nInterfaces - 1
                ' The flush runs after the read, so the list has the entries and the next call
                ' only those learned since.
                FlushIpNetTable(index)
            Next
        End If

        Return col
    End Function
    Class Arp
        Public IP As String
        Public MAC As String
    End Class
End Class

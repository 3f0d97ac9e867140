Imports System.IO
Imports System.Management
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' What LicenceManager keeps between sessions and reads about this machine.
''' </summary>
Friend Interface LicenceStore
    Property ReferenceCount() As Nullable(Of Integer)
    Property LicenceResponse() As LicenceRequest
    Property LicenceData() As String
    ReadOnly Property MachineId() As String
    ReadOnly Property MachineName() As String
    ReadOnly Property UserName() As String
    ReadOnly Property DomainName() As String
    ReadOnly Property IsVirtualMachine() As Boolean
    ReadOnly Property IsTerminalServer() As Boolean
    ReadOnly Property CurrentTime() As Date
End Interface

''' <summary>
''' Keeps the server reply, the licence data and the reference count as files in one folder per
''' product name and major.minor version under the user's local application data, and derives the
''' machine id from hardware values read through WMI.
''' </summary>
Friend NotInheritable Class LicenceState
    Implements LicenceStore

    Private ReadOnly _logger As Logger
    Private ReadOnly _responseFile As String
    Private ReadOnly _dataFile As String
    Private ReadOnly _countFile As String
    Private _machineId As String

    Friend Sub New(ByVal logger As Logger, ByVal version As System.Version, ByVal name As String)
        _logger = logger
        Dim folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), name, version.ToString(2))
        Directory.CreateDirectory(folder)
        _responseFile = Path.Combine(folder, "response.xml")
        _dataFile = Path.Combine(folder, "licence.xml")
        _countFile = Path.Combine(folder, "count")
    End Sub

    ''' <summary>
    ''' Nothing when no count is stored or the stored text is not a number.
    ''' </summary>
    Friend Property ReferenceCount() As Nullable(Of Integer) Implements LicenceStore.ReferenceCount
        Get
            Dim count As Integer
            If File.Exists(_countFile) AndAlso Integer.TryParse(File.ReadAllText(_countFile), count) Then
                Return count
            End If
            Return Nothing
        End Get
        Set(ByVal value As Nullable(Of Integer))
            File.WriteAllText(_countFile, value.Value.ToString())
        End Set
    End Property

    ''' <summary>
    ''' Nothing when no reply is stored or the stored text cannot be read back; the failure is
    ''' only logged.
    ''' </summary>
    Friend Property LicenceResponse() As LicenceRequest Implements LicenceStore.LicenceResponse
        Get
            Try
                If File.Exists(_responseFile) Then
                    Return DirectCast(SerializableRecord.FromXml(File.ReadAllText(_responseFile), _logger, GetType(LicenceRequest)), LicenceRequest)
                End If
            Catch ex As Exception
                _logger.Warning("{0}", ex.Message)
            End Try
            Return Nothing
        End Get
        Set(ByVal value As LicenceRequest)
            File.WriteAllText(_responseFile, value.ToXml())
        End Set
    End Property

    Friend Property LicenceData() As String Implements LicenceStore.LicenceData
        Get
            If File.Exists(_dataFile) Then
                Return File.ReadAllText(_dataFile)
            End If
            Return Nothing
        End Get
        Set(ByVal value As String)
            File.WriteAllText(_dataFile, value)
        End Set
    End Property

    ''' <summary>
    ''' On a virtual machine or in a remote session the user name, since hardware values there do
    ''' not name one seat; otherwise the Base64 SHA-256 of the board, BIOS and processor ids and the
    ''' processor count. Worked out once per instance.
    ''' </summary>
    Friend ReadOnly Property MachineId() As String Implements LicenceStore.MachineId
        Get
            If _machineId Is Nothing Then
                If IsTerminalServer OrElse IsVirtualMachine Then
                    _machineId = UserName
                Else
                    Dim pieces As String = GetPart("Win32_BaseBoard", "SerialNumber") & GetPart("Win32_BIOS", "SerialNumber") & _
                        GetPart("Win32_Processor", "ProcessorId") & Environment.ProcessorCount.ToString()
                    Using hasher As SHA256 = SHA256.Create()
                        _machineId = Convert.ToBase64String(hasher.ComputeHash(Encoding.ASCII.GetBytes(pieces)))
                    End Using
                End If
            End If
            Return _machineId
        End Get
    End Property

    Friend ReadOnly Property MachineName() As String Implements LicenceStore.MachineName
        Get
            Return Environment.MachineName
        End Get
    End Property

    Friend ReadOnly Property UserName() As String Implements LicenceStore.UserName
        Get
            Return Environment.UserName
        End Get
    End Property

    Friend ReadOnly Property DomainName() As String Implements LicenceStore.DomainName
        Get
            Return Environment.UserDomainName
        End Get
    End Property

    ''' <summary>
    ''' True when the BIOS maker names VMware. A maker that cannot be read counts as no virtual
    ''' machine.
    ''' </summary>
    Friend ReadOnly Property IsVirtualMachine() As Boolean Implements LicenceStore.IsVirtualMachine
        Get
            Dim maker As String = GetPart("Win32_BIOS", "Manufacturer")
            Return maker IsNot Nothing AndAlso maker.ToLowerInvariant().Contains("vmware")
        End Get
    End Property

    Friend ReadOnly Property IsTerminalServer() As Boolean Implements LicenceStore.IsTerminalServer
        Get
            Return SystemInformation.TerminalServerSession
        End Get
    End Property

    Friend ReadOnly Property CurrentTime() As Date Implements LicenceStore.CurrentTime
        Get
            Return DateTime.Now
        End Get
    End Property

    ''' <summary>
    ''' The smallest value of the property over all instances of the WMI class, or Nothing when it
    ''' cannot be read. A failing WMI service throws ProxyAuthException.
    ''' </summary>
    Private Function GetPart(ByVal className As String, ByVal propertyName As String) As String
        Try
            Dim values As New List(Of String)
            Using instances As ManagementObjectCollection = New ManagementClass(className).GetInstances()
                For Each instance As ManagementObject In instances
                    values.Add(instance(propertyName).ToString())
                Next
            End Using
            values.Sort(StringComparer.Ordinal)
            Return values(0)
        Catch ex As COMException
            Throw New ProxyAuthException(ex)
        Catch ex As Exception
            _logger.Warning("{0}.{1}: {2}", className, propertyName, ex.Message)
            Return Nothing
        End Try
    End Function

End Class

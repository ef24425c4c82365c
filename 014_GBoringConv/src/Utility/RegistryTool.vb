' Reads a chain of version subkeys under Software from the Windows registry and builds key paths
' from them for reading and writing settings. GetACADreg fills the shared string fields one after
' another, each read using earlier results in its path. Setenv and Getenv call it first, so their
' paths use freshly read values. The fields are shared by all callers and are overwritten on each
' call.
Imports Microsoft.Win32

Namespace Utility
    Public Class RegistryTool

        ''' <summary>
        ''' These fields are filled only by GetACADreg. If a read throws partway through, the fields
        ''' read before it hold new values and the rest keep whatever they held before.
        ''' </summary>
        Public Shared ACADregCurVer1 As String      '/15.0
        Public Shared ACADregCurVer2 As String      '/19.0
        Public Shared ACADregLocation As String
        Public Shared ACADregProductName As String
        Public Shared ACADCurrentProfileName As String


        ''' <summary>
        ''' Opens SubKey read-only and returns the named value, and Using closes the key even if
        ''' GetValue throws. If the subkey is absent, OpenSubKey returns Nothing and the GetValue
        ''' call throws. An empty Name reads the key's default value.
        ''' </summary>
        Private Shared Function ReadRegValue(ByVal Hive As RegistryKey, ByVal SubKey As String, ByVal Name As String) As Object
            Using Key As RegistryKey = Hive.OpenSubKey(SubKey)
                Return Key.GetValue(Name)
            End Using
        End Function


        'AutoCAD CurVer
        Public Shared Function GetACADreg() As Boolean
            ' Order matters: the second read puts the first result in its path, and the last three
            ' use both results. A failure at any step ends the chain with False. Example: if the
            ' first read yields A and the second B, the location is read from LocalMachine at the
            ' path ending A\B.
            Try
                ACADregCurVer1 = ReadRegValue(Registry.CurrentUser, "Software\Autodesk\AutoCAD", "CurVer")
                ACADregCurVer2 = ReadRegValue(Registry.CurrentUser, "Software\Autodesk\AutoCAD\" & ACADregCurVer1, "CurVer")
                ACADregLocation = ReadRegValue(Registry.LocalMachine, "Software\Autodesk\AutoCAD\" & ACADregCurVer1 & "\" & ACADregCurVer2, "AcadLocation")
                ACADregProductName = ReadRegValue(Registry.LocalMachine, "Software\Autodesk\AutoCAD\" & ACADregCurVer1 & "\" & ACADregCurVer2, "ProductName")
                ' Passing an empty name reads the default value of the Profiles key.
                ACADCurrentProfileName = ReadRegValue(Registry.CurrentUser, "Software\Autodesk\AutoCAD\" & ACADregCurVer1 & "\" & ACADregCurVer2 & "\Profiles", "")
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function


        ''' <summary>
        ''' CurrentUserの環境変数に、引数の変数を入れる
        ''' </summary>
        ''' <param name="VarName"></param>
        ''' <param name="Value"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function Setenv(ByVal VarName As String, ByVal Value As String) As Boolean
            ' The result of GetACADreg is not checked, so the key path is built from whatever the
            ' shared fields hold after it returns.
            GetACADreg()
            Dim RegKey As String = "Software\Autodesk\AutoCAD\" & ACADregCurVer1 & "\" & ACADregCurVer2 & "\FixedProfile\General"
            Setenv = False
            Try
                Dim RegObj As RegistryKey
                ' Opens the key for writing. If the key does not exist, OpenSubKey returns Nothing
                ' and SetValue throws, so the method returns False rather than creating the key.
                RegObj = Registry.CurrentUser.OpenSubKey(RegKey, True)
                RegObj.SetValue(VarName, Value)
                RegObj.Close()
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function


        ''' <summary>
        '''   レジストリから製品のパスを取得する
        ''' </summary>
        ''' <param name="VarName"></param>
        ''' <param name="Result"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function Getenv(ByVal VarName As String, ByRef Result As String) As Boolean
            GetACADreg()
            Dim RegKey As String = "Software\Autodesk\AutoCAD\" & ACADregCurVer1 & "\" & ACADregCurVer2 & "\Applications\GBoringConv"
            Getenv = False
            Try
                Dim RegObj As RegistryKey
                ' Opens the key read-only under LocalMachine. A missing key makes the call throw,
                ' and the method returns False with Result set to an empty string. A missing value
                ' name still returns True, with Result set to Nothing.
                RegObj = Registry.LocalMachine.OpenSubKey(RegKey)
                Result = RegObj.GetValue(VarName)
                RegObj.Close()
                Return True
            Catch ex As Exception
                Result = ""
                Return False
            End Try
        End Function
    End Class
End Namespace

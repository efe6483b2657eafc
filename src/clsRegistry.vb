' Reads a debug flag from the registry under the shared base key's CSVImporter subkey: "1" gives
' True, while blank, "0" or a read error (reported through ErrorAction) gives False.
Option Explicit On
Public Class clsRegistry

  Public Shared csRegKey As String = "HKEY_LOCAL_MACHINE\Software\SymeMex\Server\"


  Public Shared Function IsDebugMode() As Boolean

    Dim csValue As String


    Try

      csValue = My.Computer.Registry.GetValue(csRegKey & "CSVImporter", "CSVImporter_Debug", "")

      If Trim(csValue) = String.Empty Then Return False

      If Trim(csValue) = "0" Then Return False

      ' Any other value reaches End Function and returns the default False.
      If Trim(csValue) = "1" Then Return True

    Catch ex As Exception

      IsDebugMode = False
      Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, String.Empty, False, True)

    End Try

  End Function
End Class

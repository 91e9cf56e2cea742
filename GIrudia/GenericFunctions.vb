''' <summary>
''' Shared helpers for a CAD add-in: parsing numbers written with a comma or a dot, reporting which
''' CAD kind is targeted, detecting a first run through a per-user registry flag, locating the
''' assembly folder, and reading or writing whole text files. Registry and file errors are caught
''' and turned into sentinel results (empty string, False, or True for first run), so callers must
''' check these.
''' </summary>
Module GenericFunctions
    ''' <summary>Escape, sent to the CAD command line to cancel the running command.</summary>
    Friend Const vbEsc As String = ChrW(27)
    Friend Enum CADKind
        ARX = 1
        BRX = 2
        ZRX = 3
    End Enum

    ''' <summary>
    ''' Devuelve el valor de un texto con punto en formato number (0,00)
    ''' </summary>
    ''' <param name="TexNumero">Texto de un numero con punto (12,56 o 12.56)</param>
    ''' <returns>Double</returns>
    Friend Function PunComa(ByVal TexNumero As String) As Double
        ' Empty or non-numeric text returns negative infinity instead of throwing.
        If TexNumero = "" Or Not IsNumeric(TexNumero) Then Return Double.NegativeInfinity
        ' Commas become dots under the invariant culture, so "12,56" and "12.56" both give 12.56.
        Return Convert.ToDouble(TexNumero.Replace(",", "."), Globalization.CultureInfo.InvariantCulture)
    End Function
    Friend Function GetCADKind() As CADKind
        Return CADKind.ZRX
    End Function
    Friend Function IsFirstRun() As Boolean
        Try
            Dim Prefijo As String
            Prefijo = "Z"
            ' The key combines product name, prefix and major.minor version, e.g. 2.3 gives
            ' "Z2.3", so each minor version gets its own first run; a missing value returns "".
            If My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\Pelvovo S.L.\" & My.Application.Info.ProductName & "\" & Prefijo & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor, "FirstRun", "") = "1" Then
                Return False
            Else
                ' Storing "1" makes later calls return False.
                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\Pelvovo S.L.\" & My.Application.Info.ProductName & "\" & Prefijo & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor, "FirstRun", "1")
                Return True
            End If
        Catch ex As Exception
            ' Any registry error is treated as a first run.
            Return True
        End Try
    End Function
    Friend Function getMyPath() As String
        ' Folder of the assembly holding this module, not necessarily the host executable's.
        Return System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetAssembly(GetType(GenericFunctions)).Location)
    End Function

    Public Function GetFileContents(ByVal FullPath As String) As String
        Try
            Dim strContents As String
            Dim objReader As System.IO.StreamReader
            objReader = New System.IO.StreamReader(FullPath)
            strContents = objReader.ReadToEnd()
            objReader.Close()
            Return strContents
        Catch ex As Exception
            ' Open or read errors are indistinguishable from an empty file.
            Return ""
        End Try
    End Function
    Public Function SaveTextToFile(ByVal strData As String, ByVal FullPath As String) As Boolean
        Dim bAns As Boolean = False
        Dim objWriter As System.IO.StreamWriter
        Try
            ' This constructor overwrites an existing file; any exception leaves the result False.
            objWriter = New System.IO.StreamWriter(FullPath)
            objWriter.Write(strData)
            objWriter.Close()
            bAns = True
        Catch Ex As Exception
        End Try
        Return bAns
    End Function
End Module

' Shared helpers for the reports code: string cleanup and character checks, single-shot SQL Server
' queries and commands, license-key decoding and validation, a .NET-to-SQL type-name mapper, and
' reading and writing appSettings entries in an XML config file. Each database helper opens its
' own SqlConnection from the connection string it is given, runs the SQL text exactly as passed,
' and closes the connection in a Finally block, so no connection is shared between calls. All
' license functions first call Decrypt, which turns a hex string back into plain text. They then
' read fixed character positions: 1-6 customer number, 7-12 expiration date, 13-18 staff limit,
' 19-24 feature flags and 25-30 creation date. Dates are stored as yymmdd and rearranged to
' mm/dd/yy before conversion, so parsing follows the current culture's date rules.
Option Explicit On

Module Common


    ''' <summary>
    ''' Drops every single quote, so the result is shorter by one character per quote, e.g. "O'Neil"
    ''' becomes "ONeil".
    ''' </summary>
    Public Function RemoveApostrophes(ByVal Input As String) As String
        RemoveApostrophes = Replace(Input, "'", "")
    End Function
    Public Function ReplaceApostrophes(ByVal Input As String) As String
        ' Unlike RemoveApostrophes, the length is kept: each single quote is swapped for Chr(180)
        ' rather than removed.
        ReplaceApostrophes = Replace(Input, "'", Chr(180))
    End Function
    Public Function RemoveCRLF(ByVal Input As String) As String
        ' Only the exact Environment.NewLine sequence is removed; a lone carriage return or line
        ' feed that is not part of that sequence stays in the text.
        RemoveCRLF = Replace(Input, Environment.NewLine, "")
    End Function


    ''' <summary>
    ''' Any one listed character makes the result True, so the order of the checks changes only how
    ''' soon it stops. Spaces count only when IncludeSpaces is True, e.g. "AB C" gives False with
    ''' IncludeSpaces False, while "AB&amp;C" gives True either way. A Nothing input makes every
    ''' InStr return 0 and so gives False.
    ''' </summary>
    Public Function ContainsSpacesOrSpecialCharacters(ByVal strData As String, Optional ByVal IncludeSpaces As Boolean = True) As Boolean
        Dim ReturnValue As Boolean
        ReturnValue = False
        If IncludeSpaces AndAlso InStr(strData, " ") > 0 Then
            ReturnValue = True
        ElseIf InStr(strData, "'") > 0 Then
            ' Single Quote   'Don't allow
            ReturnValue = True
        ElseIf InStr(strData, "&") > 0 Then
            'Ampersand   &Don't allow
            ReturnValue = True
        ElseIf InStr(strData, "@") > 0 Then
            'At sign  @Don't allow
            ReturnValue = True
        ElseIf InStr(strData, "?") > 0 Then
            'Question mark  ?Don't allow
            ReturnValue = True
        ElseIf InStr(strData, "#") > 0 Then
            'Number sign  #Don't allow
            ReturnValue = True
        ElseIf InStr(strData, "<") > 0 Then
            'Less Than Sign  <Don't allow
            ReturnValue = True
        ElseIf InStr(strData, ">") > 0 Then
            'greater Than Sign  >Don't allow
            ReturnValue = True
        ElseIf InStr(strData, "=") > 0 Then
            'Equal Sign (Equal Sign and Equals Sign are the same)  =Don't allow
            ReturnValue = True
        ElseIf InStr(strData, "%") > 0 Then
            'Percent Sign   %Don't allow
            ReturnValue = True
        ElseIf InStr(strData, "(") > 0 Then
            'Opening Parenthesis   (Don't allow
            ReturnValue = True
        ElseIf InStr(strData, ")") > 0 Then
            'Closing Parenthesis  )Don't allow
            ReturnValue = True
        ElseIf InStr(strData, "+") > 0 Then
            'Plus Sign  +Don't allow
            ReturnValue = True
        ElseIf InStr(strData, "/") > 0 Then
            'Slash  /Don't allow
            ReturnValue = True
        ElseIf InStr(strData, "\") > 0 Then
            'Backslash  \ Don't allow
            ReturnValue = True
        End If
        ' Assigned once at the end so that every branch above only has to set ReturnValue.
        ContainsSpacesOrSpecialCharacters = ReturnValue

    End Function

    Public Function GetCount(ByVal strSQL As String, ByVal cnString As String) As Integer
        Dim cnAdmin As System.Data.SqlClient.SqlConnection
        Dim cmd As System.Data.SqlClient.SqlCommand
        'Instantiate a connection
        cnAdmin = New System.Data.SqlClient.SqlConnection()
        cnAdmin.ConnectionString = cnString
        ' Open sits outside the Try, so a failure to connect goes straight to the caller with
        ' nothing to close.
        cnAdmin.Open()
        'Instantiate a SqlCommand
        cmd = New System.Data.SqlClient.SqlCommand()
        cmd.CommandType = CommandType.Text
        cmd.Connection = cnAdmin
        cmd.CommandText = strSQL
        Try
            ' ExecuteScalar returns the first column of the first row; with no rows it is Nothing
            ' and CInt turns that into 0, while a database NULL cannot be converted and throws.
            GetCount = CInt(cmd.ExecuteScalar)
        Finally
            'Close the command object and the SqlConnection cn
            cmd = Nothing
            ' Runs whether or not the query throws, so the connection is released on both paths.
            cnAdmin.Close()
        End Try
    End Function

    Public Function GetValue(ByVal strSQL As String, ByVal cnString As String) As String
        Dim cnAdmin As System.Data.SqlClient.SqlConnection
        Dim cmd As System.Data.SqlClient.SqlCommand
        Dim oResult As Object
        'Instantiate a connection
        cnAdmin = New System.Data.SqlClient.SqlConnection()
        cnAdmin.ConnectionString = cnString
        cnAdmin.Open()
        'Instantiate a SqlCommand
        cmd = New System.Data.SqlClient.SqlCommand()
        cmd.CommandType = CommandType.Text
        cmd.Connection = cnAdmin
        cmd.CommandText = strSQL

        Try
            oResult = cmd.ExecuteScalar()
        Finally
            'Close the command object and the SqlConnection cn
            cmd = Nothing
            cnAdmin.Close()
        End Try

        ' Nothing means the query returned no rows and DBNull means the first column was NULL;
        ' both become "" so callers never have to handle either.
        If oResult Is Nothing Then
            GetValue = ""
        ElseIf Not IsDBNull(oResult) Then
            GetValue = oResult.ToString
        Else
            GetValue = ""
        End If
    End Function

    Public Function GetInteger(ByVal strSQL As String, ByVal cnString As String) As Integer
        Dim cnAdmin As System.Data.SqlClient.SqlConnection
        Dim cmd As System.Data.SqlClient.SqlCommand
        Dim oResult As Object
        'Instantiate a connection
        cnAdmin = New System.Data.SqlClient.SqlConnection()
        cnAdmin.ConnectionString = cnString
        cnAdmin.Open()
        'Instantiate a SqlCommand
        cmd = New System.Data.SqlClient.SqlCommand()
        cmd.CommandType = CommandType.Text
        cmd.Connection = cnAdmin
        cmd.CommandText = strSQL

        Try
            oResult = cmd.ExecuteScalar
        Finally
            'Close the command object and the SqlConnection cn
            cmd = Nothing
            cnAdmin.Close()
        End Try
        If oResult Is Nothing Then
            GetInteger = 0
        ElseIf Not IsDBNull(oResult) Then
            ' CInt rounds fractional values to the nearest even integer, e.g. 2.5 gives 2, and
            ' throws on text that is not numeric or on values outside the Integer range.
            GetInteger = CInt(oResult)
        Else
            GetInteger = 0
        End If
    End Function

    Public Function GetBoolean(ByVal strSQL As String, ByVal cnString As String) As Boolean
        Dim cnAdmin As System.Data.SqlClient.SqlConnection
        Dim cmd As System.Data.SqlClient.SqlCommand
        Dim oResult As Object
        'Instantiate a connection
        cnAdmin = New System.Data.SqlClient.SqlConnection()
        cnAdmin.ConnectionString = cnString
        cnAdmin.Open()
        'Instantiate a SqlCommand
        cmd = New System.Data.SqlClient.SqlCommand()
        cmd.CommandType = CommandType.Text
        cmd.Connection = cnAdmin
        cmd.CommandText = strSQL

        Try
            oResult = cmd.ExecuteScalar
        Finally
            'Close the command object and the SqlConnection cn
            cmd = Nothing
            cnAdmin.Close()
        End Try
        If oResult Is Nothing Then
            GetBoolean = False
        ElseIf Not IsDBNull(oResult) Then
            ' Late-bound comparison of the object with True; only a value that compares equal to
            ' True gives True, and everything else gives False.
            If oResult = True Then
                GetBoolean = True
            Else
                GetBoolean = False
            End If
        Else
            GetBoolean = False
        End If
    End Function

    ''' <summary>
    ''' Returns ExecuteNonQuery's count of affected rows for INSERT, UPDATE and DELETE, and -1 for
    ''' statements that report no row count, such as DDL.
    ''' </summary>
    Public Function ExecSQLCommand(ByVal strSQL As String, ByVal cnString As String) As Integer
        Dim cnAdmin As System.Data.SqlClient.SqlConnection
        Dim cmd As System.Data.SqlClient.SqlCommand

        'Instantiate a connection
        cnAdmin = New System.Data.SqlClient.SqlConnection()
        cnAdmin.ConnectionString = cnString
        cnAdmin.Open()
        'Instantiate a SqlCommand
        cmd = New System.Data.SqlClient.SqlCommand()
        cmd.CommandType = CommandType.Text
        cmd.Connection = cnAdmin
        cmd.CommandText = strSQL
        Try
            ExecSQLCommand = cmd.ExecuteNonQuery()
        Finally
            'Close the command object and the SqlConnection cn
            cmd = Nothing
            cnAdmin.Close()
        End Try
    End Function

    ''' <summary>
    ''' The Integer literals are converted implicitly to the String return type, so the caller gets
    ''' "1" or "0".
    ''' </summary>
    Public Function UBool(ByVal BoolValue As Boolean) As String
        If BoolValue = True Then
            Return 1
        Else
            Return 0
        End If
    End Function
    Public Function GetYesNo(ByVal BoolValue As Boolean) As String
        If BoolValue = True Then
            Return "Yes"
        Else
            Return "No"
        End If
    End Function
    ''' <summary>
    ''' The table name is appended directly after DROP Table. Only a SqlException, for example for a
    ''' table that does not exist, is turned into a False result; any other exception passes to the
    ''' caller.
    ''' </summary>
    Public Function DeleteDBTable(ByVal DBTableName As String, ByVal cnString As String) As Boolean
        DeleteDBTable = True
        Dim cnAdmin As System.Data.SqlClient.SqlConnection
        cnAdmin = New System.Data.SqlClient.SqlConnection
        cnAdmin.ConnectionString = cnString
        cnAdmin.Open()
        'Instantiate a SqlCommand
        Dim cmd As System.Data.SqlClient.SqlCommand
        cmd = New System.Data.SqlClient.SqlCommand
        cmd.CommandType = CommandType.Text
        cmd.Connection = cnAdmin

        Dim strSQL As New System.Text.StringBuilder
        strSQL.Append("DROP Table " & DBTableName)
        cmd.CommandText = strSQL.ToString

        Try
            cmd.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            DeleteDBTable = False
        Finally
        End Try
        ' Placed after the Try, so it runs on success and after a caught SqlException.
        cnAdmin.Close()
    End Function

    ''' <summary>
    ''' The result is in the same hex form that Decrypt accepts.
    ''' </summary>
    Public Function MakeEncryptedKey() As String
        Dim NewKeyString As String = ""
        Dim EncryptedKeyString As String
        EncryptedKeyString = Encrypt(NewKeyString)
        Return EncryptedKeyString
    End Function

    ''' <summary>
    ''' Encrypt and Decrypt build the Symmetric object and the password Data in the same way;
    ''' changing the provider, flag or password in only one of them would stop existing keys from
    ''' decrypting.
    ''' </summary>
    Public Function Encrypt(ByVal DataToBeEncrypted As String) As String
        Dim objSymmetric As New Reports.encryption.Symmetric(Reports.encryption.Symmetric.Provider.Rijndael, True)
        Dim objDataPassword As New Reports.encryption.Data("veryg")
        Dim objDataToBeEncrypted As New Reports.encryption.Data(DataToBeEncrypted)
        Dim objDataEncrypted As Reports.encryption.Data
        Dim strEncrypted As String
        ' Encrypt
        objDataEncrypted = objSymmetric.Encrypt(objDataToBeEncrypted, objDataPassword)
        ' The encrypted bytes are returned as hex text, which is why IsValidLicenseKey checks for
        ' a fixed length of 64 characters.
        strEncrypted = objDataEncrypted.ToHex
        Encrypt = strEncrypted
    End Function
    Public Function Decrypt(ByVal DataToBeUnencrypted As String) As String
        Dim objSymmetric As New Reports.encryption.Symmetric(Reports.encryption.Symmetric.Provider.Rijndael, True)
        Dim objDataDecrypted As Reports.encryption.Data
        Dim objDataPassword As New Reports.encryption.Data("veryg")
        Dim objDataEncrypted As New Reports.encryption.Data
        ' The input is read as hex; any exception raised here or in Decrypt goes to the caller,
        ' and IsValidLicenseKey is the only caller in this module that catches it.
        objDataEncrypted.Hex = DataToBeUnencrypted
        ' Decrypt
        objDataDecrypted = objSymmetric.Decrypt(objDataEncrypted, objDataPassword)
        Decrypt = objDataDecrypted.ToString
    End Function
    Public Function GetCustomerIDFromLicenseKey(ByVal LicenseKey As String) As String

        Dim strDecryptedLicenseKey As String = Decrypt(LicenseKey)

        ' Prefixes "C" to the first six decrypted characters, e.g. "000123..." becomes "C000123",
        ' the seven-character form that IsValidCustomerID checks.
        GetCustomerIDFromLicenseKey = "C" & Left(strDecryptedLicenseKey, 6)
    End Function
    Public Function GetExpirationDateFromLicenseKey(ByVal LicenseKey As String) As Date
        Dim strDecryptedLicenseKey As String = Decrypt(LicenseKey)
        Dim strTempDate As String
        ' Characters 7-12 stored as yymmdd are rearranged to mm/dd/yy, e.g. "251231" becomes
        ' "12/31/25"; CDate throws if the text is not a date.
        strTempDate = Mid(strDecryptedLicenseKey, 9, 2) & "/" & Mid(strDecryptedLicenseKey, 11, 2) & "/" & Mid(strDecryptedLicenseKey, 7, 2)
        GetExpirationDateFromLicenseKey = CDate(strTempDate)
    End Function
    Public Function GetStaffLimitFromLicenseKey(ByVal LicenseKey As String) As Long
        Dim strDecryptedLicenseKey As String = Decrypt(LicenseKey)
        ' The six characters at 13-18 are converted implicitly to Long, e.g. "000050" gives 50;
        ' text that is not numeric throws.
        GetStaffLimitFromLicenseKey = Mid(strDecryptedLicenseKey, 13, 6)
    End Function
    Public Function GetFeaturesFromLicenseKey(ByVal LicenseKey As String) As String
        Dim strDecryptedLicenseKey As String = Decrypt(LicenseKey)
        ' Returns the six flag characters as text; IsValidLicenseKey accepts only 0 or 1 in each
        ' position.
        GetFeaturesFromLicenseKey = Mid(strDecryptedLicenseKey, 19, 6)
    End Function
    Public Function GetCreationDateFromLicenseKey(ByVal LicenseKey As String) As Date
        Dim strDecryptedLicenseKey As String = Decrypt(LicenseKey)
        Dim strTempDate As String
        ' Same yymmdd to mm/dd/yy rearrangement as the expiration date, applied to characters
        ' 25-30.
        strTempDate = Mid(strDecryptedLicenseKey, 27, 2) & "/" & Mid(strDecryptedLicenseKey, 29, 2) & "/" & Mid(strDecryptedLicenseKey, 25, 2)
        GetCreationDateFromLicenseKey = CDate(strTempDate)
    End Function
    ''' <summary>
    ''' Valid means seven characters, a leading "C" in either case, six numeric characters, and a
    ''' number that is not strictly between 500 and 989898. For example, "C000123" (123) is True,
    ''' while "C001000" (1000) is False; 500 and 989898 themselves are allowed.
    ''' </summary>
    Public Function IsValidCustomerID(ByVal CustomerID As String) As Boolean
        IsValidCustomerID = True
        If Len(CustomerID) <> 7 Then
            IsValidCustomerID = False
        ElseIf UCase(Mid(CustomerID, 1, 1)) <> "C" Then
            IsValidCustomerID = False
        Else
            Dim strCustomerNumber As String = ""
            strCustomerNumber = Mid(CustomerID, 2, 6)
            If Not IsNumeric(strCustomerNumber) Then
                IsValidCustomerID = False
            Else
                Dim intCustomerNumber As Long = 0
                ' Implicit string-to-Long conversion; it cannot fail here because IsNumeric has
                ' already passed.
                intCustomerNumber = strCustomerNumber
                If intCustomerNumber > 500 And intCustomerNumber < 989898 Then
                    IsValidCustomerID = False
                End If
            End If
        End If
    End Function
    Public Function HasReportingFeature(ByVal EncryptedLicenseKey As String) As Boolean
        Dim strDecryptedLicenseKey As String = ""
        strDecryptedLicenseKey = Decrypt(EncryptedLicenseKey)
        ' Reads the last of the six flags at 19-24; only "1" counts, and a decrypted text shorter
        ' than 24 characters gives "" and so False.
        Dim strChar As String = Mid(strDecryptedLicenseKey, 24, 1)
        If strChar = "1" Then
            Return True
        End If
        Return False
    End Function

    Public Function IsValidLicenseKey(ByVal EncryptedLicenseKey As String) As Boolean
        Dim strDecryptedLicenseKey As String = ""
        IsValidLicenseKey = True
        ' Checks run in order, and each failure returns False at once; the hex key must be exactly
        ' 64 characters before any decryption is attempted.
        If Len(EncryptedLicenseKey) <> 64 Then
            IsValidLicenseKey = False
        Else
            Try
                strDecryptedLicenseKey = Decrypt(EncryptedLicenseKey)
            Catch
                IsValidLicenseKey = False
                Exit Function
            End Try
            ' The default IncludeSpaces is True, so a space anywhere in the decrypted text also
            ' rejects the key.
            If ContainsSpacesOrSpecialCharacters(strDecryptedLicenseKey) Then
                IsValidLicenseKey = False
            Else
                Dim x As Integer = 0
                Dim y As String = ""
                ' make sure first 30 characters are numeric
                For x = 1 To 25 Step 6
                    y = Mid(strDecryptedLicenseKey, x, 6)
                    If Not IsNumeric(y) Then
                        IsValidLicenseKey = False
                        Exit Function
                    End If
                Next
                ' customer id must be less than 500 or greater than 980000
                y = Mid(strDecryptedLicenseKey, 1, 6)
                Dim lngCustid As Long = CLng(y)
                ' The empty Then branch accepts the key, so 500 and 980000 themselves are
                ' rejected; for example, 000123 passes and 500000 fails.
                If lngCustid < 500 Or lngCustid > 980000 Then

                Else
                    IsValidLicenseKey = False
                    Exit Function
                End If
                ' must be a valid expiration date
                y = Mid(strDecryptedLicenseKey, 7, 6)
                ' Rearranges yymmdd to mm/dd/yy, the same way GetExpirationDateFromLicenseKey
                ' does.
                Dim strTempDate As String = Mid(y, 3, 2) & "/" & Mid(y, 5, 2) & "/" & Mid(y, 1, 2)
                If Not IsDate(strTempDate) Then
                    IsValidLicenseKey = False
                    Exit Function
                End If
                ' must be a valid creation date
                y = Mid(strDecryptedLicenseKey, 25, 6)
                strTempDate = Mid(y, 3, 2) & "/" & Mid(y, 5, 2) & "/" & Mid(y, 1, 2)
                If Not IsDate(strTempDate) Then
                    IsValidLicenseKey = False
                    Exit Function
                End If
                ' must be a current expiration date
                y = Mid(strDecryptedLicenseKey, 7, 6)
                strTempDate = Mid(y, 3, 2) & "/" & Mid(y, 5, 2) & "/" & Mid(y, 1, 2)
                ' The right side is today's date as a string, which is converted back to a Date at
                ' midnight, so a key that expires today still passes.
                If CDate(strTempDate) < Now.ToShortDateString Then
                    IsValidLicenseKey = False
                    Exit Function
                End If
                ' creation date must not be in the future
                y = Mid(strDecryptedLicenseKey, 25, 6)
                strTempDate = Mid(y, 3, 2) & "/" & Mid(y, 5, 2) & "/" & Mid(y, 1, 2)
                ' With the same midnight comparison, a key created today passes and one dated
                ' tomorrow fails.
                If CDate(strTempDate) > Now.ToShortDateString Then
                    IsValidLicenseKey = False
                    Exit Function
                End If
                ' validate flags
                Dim z As Integer = 0
                Dim strChar As String = ""
                ' Each of the six flag characters must convert to a number no greater than 1, e.g.
                ' "101100" passes and "120000" fails.
                For z = 19 To 24
                    strChar = Mid(strDecryptedLicenseKey, z, 1)
                    If CDbl(strChar) > 1 Then
                        IsValidLicenseKey = False
                        ' Leaving the loop has the same effect as leaving the function because
                        ' nothing follows it, and the result is already False.
                        Exit For
                    End If
                Next
            End If
        End If
    End Function

    ''' <summary>
    ''' Maps a .NET type name, compared in upper case, to a SQL column type. For Decimal, a scale
    ''' above 0 gives REAL, otherwise a precision above 0 gives BIGINT, and otherwise INT; e.g.
    ''' precision 18, scale 2 gives REAL. A columnSize of -1 gives VARCHAR(255), and any type not
    ''' listed, such as System.Boolean, returns the text "Unidentified Data Type".
    ''' </summary>
    Public Function GetSQLDataType(ByVal type As Object, ByVal columnSize As Integer, ByVal numericPrecision As Integer, ByVal numericScale As Integer) As String
        Dim sqlType As String = ""
        Select Case UCase(type.ToString())
            Case "SYSTEM.STRING"
                ' Character strings.
                If columnSize = -1 Then
                    sqlType = "VARCHAR(255)"
                Else
                    sqlType = "VARCHAR(" & columnSize & ")"
                End If
            Case "SYSTEM.DECIMAL"
                ' Fixed precision and scale numeric data from -10^38 -1 through 10^38 -1.
                If numericScale > 0 Then
                    sqlType = "REAL"
                ElseIf numericPrecision > 0 Then
                    sqlType = "BIGINT"
                Else
                    sqlType = "INT"
                End If
            Case "SYSTEM.DOUBLE", "SYSTEM.SINGLE"
                ' Floating precision number data from -1.79E + 308 through 1.79E + 308.
                sqlType = "REAL"
            Case "SYSTEM.INT64"
                ' Integer data from -2^63 (-9223372036854775808) through 2^63-1 (9223372036854775807).
                sqlType = "BIGINT"
            Case "SYSTEM.INT16", "SYSTEM.INT32"
                ' Integer data from -2^31 (-2,147,483,648) through 2^31 - 1 (2,147,483,647).
                sqlType = "INT"
            Case "SYSTEM.DATETIME"
                ' Date and time data from January 1, 1753, through December 31, 9999.
                sqlType = "DATETIME"
            Case Else
                sqlType = "Unidentified Data Type"
        End Select

        GetSQLDataType = sqlType
    End Function
    Public Sub UpdateAppSetting(ByVal KeyName As String, ByVal KeyValue As String)
        Dim xmlConfig As System.Xml.XmlDocument = New System.Xml.XmlDocument()
        ' With no resolver, loading does not fetch external DTDs or entities named in the file.
        xmlConfig.XmlResolver = Nothing
        Try
            xmlConfig.Load(System.Windows.Forms.Application.StartupPath & "\pdexpress.config")
            ' Every appSettings child whose first attribute equals KeyName gets its second
            ' attribute replaced, so duplicate keys are all updated; a missing key adds nothing.
            For Each xmlNode As System.Xml.XmlElement In xmlConfig.DocumentElement
                If xmlNode.Name = "appSettings" Then
                    For Each keyValuePair As System.Xml.XmlNode In xmlNode.ChildNodes
                        If keyValuePair.Attributes(0).Value = KeyName Then
                            keyValuePair.Attributes(1).Value = KeyValue
                        End If
                    Next
                End If
            Next
            ' Save is reached only if the whole walk succeeds; any exception, such as a missing
            ' file or a child with fewer than two attributes, skips it, so the file is left
            ' unchanged.
            xmlConfig.Save(System.Windows.Forms.Application.StartupPath & "\pdexpress.config")
        Catch
            'Ignore all exceptions.
        End Try
    End Sub
    ''' <summary>
    ''' Returns "Key Not Found" when the key is absent or when any exception occurs; if several
    ''' entries match, the last one read wins.
    ''' </summary>
    Public Function GetAppSetting(ByVal KeyName As String) As String
        GetAppSetting = "Key Not Found"
        Dim xmlConfig As System.Xml.XmlDocument = New System.Xml.XmlDocument()
        xmlConfig.XmlResolver = Nothing
        Try
            xmlConfig.Load(System.Windows.Forms.Application.StartupPath & "\pdexpress.config")
            For Each xmlNode As System.Xml.XmlElement In xmlConfig.DocumentElement
                If xmlNode.Name = "appSettings" Then
                    For Each keyValuePair As System.Xml.XmlNode In xmlNode.ChildNodes
                        If keyValuePair.Attributes(0).Value = KeyName Then
                            GetAppSetting = keyValuePair.Attributes(1).Value
                        End If
                    Next
                End If
            Next

        Catch
            'Ignore all exceptions.
        End Try
    End Function
End Module

Imports FenbeTra

''' <summary>The rules of the forms' shared helpers that need no server.</summary>
Public Class FormsGlobalRulesTests

    ''' <summary>
    ''' Field types come from the column name alone: DATE1 and NUMDATE are dates, SEQUENCE is
    ''' numeric, BOL3 is yes/no and a TEXT column stays a string field.
    ''' </summary>
    <Fact>
    Public Sub FieldTypeFollowsTheColumnName()
        Assert.Equal(FieldType.DATE_FIELD, mdlFormsGlobal.GetFieldType("DATE1"))
        Assert.Equal(FieldType.DATE_FIELD, mdlFormsGlobal.GetFieldType("NUMDATE"))
        Assert.Equal(FieldType.NUMERIC_FIELD, mdlFormsGlobal.GetFieldType("SEQUENCE"))
        Assert.Equal(FieldType.YESNO_FIELD, mdlFormsGlobal.GetFieldType("BOL3"))
        Assert.Equal(FieldType.STRING_FIELD, mdlFormsGlobal.GetFieldType("TEXT1"))
    End Sub

    <Fact>
    Public Sub DateLiteralsFollowTheDatabase()
        Dim dt As New Date(2024, 3, 7, 9, 5, 0)
        ' The same moment gives three dialects. Oracle gets To_Date with day-first text, and the
        ' True third argument adds hours and minutes. SQL Server gets a CONVERT of the date only
        ' under style 120. Access gets one run of fourteen digits with the time part zeroed.
        Assert.Equal("To_Date('07-03-2024 09:05', 'DD-MM-YYYY HH24:MI')", Date2Sql(dt, DornenoDbType.ORACLE_DB, True))
        Assert.Equal("CONVERT(datetime, '2024-03-07', 120)", Date2Sql(dt, DornenoDbType.MSSQL_DB))
        Assert.Equal("20240307000000", Date2Sql(dt, DornenoDbType.ACCESS_DB))
    End Sub

    <Fact>
    Public Sub DateTextWithATimeKeepsTheTime()
        Dim bHasTime As Boolean
        ' A 12-hour text with PM lands on the evening hour and sets bHasTime; seconds in a 24-hour
        ' text are kept as well.
        Assert.Equal(New Date(2024, 3, 7, 21, 5, 0), StringToDate("07-03-2024 9:05 PM", bHasTime))
        Assert.True(bHasTime)
        Assert.Equal(New Date(2024, 3, 7, 9, 5, 30), StringToDate("07-03-2024 09:05:30", bHasTime))
    End Sub

    <Fact>
    Public Sub NumericFilterTextTakesOneLeadingOperator()
        ' Only one operator may lead: >= and <> pass, while => fails. Thousand dots, a decimal
        ' comma, a leading minus and a trailing percent still count as numeric, but a letter does
        ' not.
        Assert.True(IsNumericData(">=10"))
        Assert.True(IsNumericData("<>5"))
        Assert.True(IsNumericData("-1.250,5%"))
        Assert.False(IsNumericData("=>5"))
        Assert.False(IsNumericData("12a"))
    End Sub

    <Fact>
    Public Sub NumericPartStripsTheTextAroundANumber()
        ' The words before and after the number are dropped, while its dots, comma and percent
        ' sign are kept.
        Assert.Equal("1.250,00", NumericPart("EUR 1.250,00 total"))
        Assert.Equal("15%", NumericPart("about 15%"))
    End Sub

    <Fact>
    Public Sub InputMasksAddAndStripTheirLiterals()
        ' A backslash marks a literal the mask puts between the digits, and trailing tildes in the
        ' mask leave the result unchanged; stripping takes the literal out again.
        Assert.Equal("12-34", AddInputMaskToValue("99\-99", "1234"))
        Assert.Equal("12-34", AddInputMaskToValue("99\-99~~", "1234"))
        Assert.Equal("1234", StripInputMaskFromValue("99\-99", "12-34", False))
    End Sub

    <Fact>
    Public Sub IllegalDirectoryCharactersAreReplaced()
        ' Without an extra list, the slash, colon and question mark are each replaced. The third
        ' argument adds characters such as # to the set.
        Assert.Equal("a_b_c_d", StripIllegalDirChars("a/b:c?d", "_", Nothing))
        Assert.Equal("a_b", StripIllegalDirChars("a#b", "_", New Char() {"#"c}))
    End Sub

    <Fact>
    Public Sub InvisibleMacroIgnoresSpacesAndCase()
        ' Spaces inside the parentheses and the case of true do not matter, but 0 does not count
        ' as setting it.
        Assert.True(IsSetInvMacro("SetInvisible( true )"))
        Assert.False(IsSetInvMacro("SetInvisible(0)"))
    End Sub

    <Fact>
    Public Sub OdmaKeysAndItemKeysConvertBothWays()
        Dim oEnvironment As New clsEnvironment("Test", "DornenoDirectTest")
        ' The ODMA id joins the prefix, a folder built from the environment's first argument, the
        ' key and the extension. A name passed in follows a dollar sign. Odma2Dorneno takes both
        ' forms back to the bare key, and text without the prefix comes back unchanged.
        Dim sOdma As String = mdlGlobal.Dorneno2Odma("ABC123", "", ".docx", oEnvironment)
        Assert.Equal("::ODMA\DECOSDOCTest\ABC123.docx", sOdma)
        Assert.Equal("ABC123", mdlGlobal.Odma2Dorneno(sOdma, oEnvironment))
        Assert.Equal("TEMPLATE_X", mdlGlobal.Odma2Dorneno("TEMPLATE_X", oEnvironment))
        Dim sNamed As String = mdlGlobal.Dorneno2Odma("ABC123", "Letter v1.2", ".doc", oEnvironment)
        Assert.Equal("::ODMA\DECOSDOCTest\ABC123$Letter v1.2.doc", sNamed)
        Assert.Equal("ABC123", mdlGlobal.Odma2Dorneno(sNamed, oEnvironment))
    End Sub

    <Fact>
    Public Sub FilterConditionsFollowTheFieldType()
        ' Text becomes a LIKE with quotes doubled and upper-cased. Strict mode (sixth argument)
        ' gives an upper-case equality instead and answers an operator with StrictFilterOperator.
        ' Numbers keep their operator on IT_SEQUENCE, and bad text gives INVALID. A date with =
        ' spans its whole day, and the last flag yields a FILTERXML element.
        Assert.Equal("TEXT3 LIKE '%O''NEIL%'", GetFilterQuery("o'neil", "TEXT3", DornenoDbType.MSSQL_DB))
        Assert.Equal("UPPER(TEXT3) = 'AB'", GetFilterQuery("ab", "TEXT3", DornenoDbType.ORACLE_DB, "", "", True))
        Assert.Equal("StrictFilterOperator", GetFilterQuery("<5", "TEXT3", DornenoDbType.MSSQL_DB, "", "", True))
        Assert.Equal("IT_SEQUENCE >=10", GetFilterQuery(">=10", "SEQUENCE", DornenoDbType.MSSQL_DB))
        Assert.Equal("INVALID", GetFilterQuery("12a", "SEQUENCE", DornenoDbType.MSSQL_DB))
        Assert.Equal("DATE1 >= CONVERT(datetime, '2024-03-07', 120) AND DATE1 < CONVERT(datetime, '2024-03-08', 120)",
                     GetFilterQuery(New Date(2024, 3, 7), "DATE1", DornenoDbType.MSSQL_DB, "", "="))
        Assert.Equal("INVALID", GetFilterQuery("soon", "DATE1", DornenoDbType.MSSQL_DB, "", "="))
        Assert.Equal("<FILTERXML FIELDNAME='BOL3' FILTERVALUE='1 OR Y OR J' />", GetFilterQuery("true", "BOL3", DornenoDbType.MSSQL_DB, "", "", False, True))
    End Sub

End Class

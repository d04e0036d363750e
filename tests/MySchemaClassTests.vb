' Both tests change the current directory and the console, so they stay in this one class.
Public Class MySchemaClassTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own fresh temporary
    ''' directory and never sees another test's in.xsd or out.xsd.
    ''' </summary>
    Private ReadOnly dir As String = Directory.CreateTempSubdirectory().FullName

    ' Runs the program as its start does, in this test's own directory, on a schema whose
    ' complex type has the given name; returns what it printed.
    Private Function Run(typeName As String) As String
        ' The element always refers to AddressType, and only the complex type's name changes, so a
        ' test can make that lookup fail.
        Dim schema = <xs:schema xmlns:xs="http://www.w3.org/2001/XMLSchema">
                         <xs:element name="address" type="AddressType"/>
                         <xs:complexType name=<%= typeName %>>
                             <xs:sequence>
                                 <xs:element name="street" type="xs:string"/>
                                 <xs:element name="city" type="xs:string"/>
                             </xs:sequence>
                         </xs:complexType>
                     </xs:schema>
        schema.Save(Path.Combine(dir, "in.xsd"))
        Dim output As New StringWriter()
        Dim standardOutput = Console.Out
        Dim previous = Directory.GetCurrentDirectory()
        ' Main gets the relative name in.xsd, so it must run with dir as the current directory,
        ' and the tests look for out.xsd there too.
        Directory.SetCurrentDirectory(dir)
        Console.SetOut(output)
        Try
            MySchemaClass.Main({"in.xsd"})
        Finally
            ' Restoring in Finally means a throwing Main cannot leave the console and current
            ' directory changed for later code.
            Console.SetOut(standardOutput)
            Directory.SetCurrentDirectory(previous)
        End Try
        Return output.ToString()
    End Function

    <Fact>
    Sub AppendsTwoCapitalLettersProvinceInitialsToAddressType()
        Assert.Equal("", Run("AddressType"))
        Dim outPath = Path.Combine(dir, "out.xsd")
        Dim xs As XNamespace = "http://www.w3.org/2001/XMLSchema"
        Dim written = XDocument.Load(outPath)
        Assert.Equal("provinceInitials", written.Descendants(xs + "sequence").Single().Elements().Last().@name)
        Dim schemas As New XmlSchemaSet()
        schemas.Add(Nothing, outPath)
        schemas.Compile()
        ' With no handler, Validate throws on the first error, so a call that returns means the
        ' value matched.
        Dim validate = Sub(initials As String) XDocument.Parse(
            "<address><street/><city/><provinceInitials>" & initials & "</provinceInitials></address>").Validate(schemas, Nothing)
        validate("ON")
        ' Rejecting lowercase letters and a third letter pins the rule to exactly two capitals.
        Assert.Throws(Of XmlSchemaValidationException)(Sub() validate("on"))
        Assert.Throws(Of XmlSchemaValidationException)(Sub() validate("ONT"))
    End Sub

    <Fact>
    Sub ReportsMissingAddressTypeAndWritesNothing()
        ' Only the letter case differs, so the type lookup must be case-sensitive.
        Assert.Equal("No complex type called [AddressType] found." & Environment.NewLine, Run("addressType"))
        Assert.False(File.Exists(Path.Combine(dir, "out.xsd")))
    End Sub
End Class

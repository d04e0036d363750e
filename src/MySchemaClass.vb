' Loads an XML schema from the path given as the first command-line argument and appends a
' provinceInitials element to the top-level complex type named AddressType. It then writes the
' edited schema to out.xsd. The schema is read and its reader closed before any edit, and
' GetComplexType searches only the schema's top-level items. If no match is found, a message is
' printed and no file is written.
Imports System
Imports System.Xml
Imports System.Xml.Schema


Class MySchemaClass
    
    Overloads Shared Sub Main(args as String())
        Dim filename as String
        ' Requires at least one argument, since an empty args array makes this index throw.
        filename = args(0)
        EditComplexTypes (filename)
    End Sub              
              
    Private Shared Sub EditComplexTypes (filename as String)
        Dim reader as XmlTextReader = New XmlTextReader(filename)
        ' With no validation handler passed, schema read errors surface as exceptions.
        Dim schema as XmlSchema = XmlSchema.Read(reader, Nothing)
        reader.Close()
        
        Dim addressType as XmlSchemaComplexType = GetComplexType(schema, "AddressType")
        if addressType is Nothing then
            System.Console.WriteLine("No complex type called [AddressType] found.")
        Else
            Dim provinceInitials as XmlSchemaElement = New XmlSchemaElement()
            provinceInitials.Name = "provinceInitials"
            Dim stringSType as XmlSchemaSimpleType = New XmlSchemaSimpleType()
            Dim stringRestriction as XmlSchemaSimpleTypeRestriction = New XmlSchemaSimpleTypeRestriction()
            stringRestriction.BaseTypeName = New XmlQualifiedName("string", "http://www.w3.org/2001/XMLSchema")
            stringSType.Content = stringRestriction
            provinceInitials.SchemaType = stringSType
            Dim patternFacet as XmlSchemaPatternFacet = New XmlSchemaPatternFacet()
            ' XSD patterns match the whole value, so "ON" passes while "On" or "ONT" fails.
            patternFacet.Value = "[A-Z]{2}"
            stringRestriction.Facets.Add(patternFacet)
            
            ' Assumes AddressType's content model is a sequence, and the new element goes after
            ' its existing items.
            Dim sequence as XmlSchemaSequence = CType(addressType.Particle, XmlSchemaSequence)
            sequence.Items.Add(provinceInitials)
            
            ' Writes to out.xsd in the working directory; a Nothing encoding leaves the writer's
            ' default encoding in use.
            Dim writer as XmlTextWriter = New XmlTextWriter("out.xsd", Nothing)
            writer.Formatting = Formatting.Indented
            schema.Write(writer)
            writer.Close()
        End If
    End Sub
    
    ' Returns the correct complex type definition, given
    ' the XmlSchema and type name to search for. 
    Private Shared Function GetComplexType(schema as XmlSchema, typeName as String) as XmlSchemaComplexType         
        
        Dim xso as XmlSchemaObject
        For Each xso In schema.Items
            If TypeOf xso Is XmlSchemaComplexType then
                Dim ct as XmlSchemaComplexType = CType(xso, XmlSchemaComplexType)
                ' Exact, case-sensitive comparison, and the first matching type is returned.
                If ct.Name = typeName then
                    Return ct
                End If                
            End If
        Next
        Return Nothing
    End Function
    
End Class

' Manages two stores of ellipsoid and projection definitions: a read-only XML document embedded in
' the assembly and a user-editable Custom.xml file beside the executable. An instance loads both
' documents in its constructor, then answers list-view, name-check and lookup requests from those
' in-memory copies; SaveCustomXmlDoc writes the custom copy back to disk. The shared
' GetElementDirectly and GetAllNamesForOptions work without an instance and stream the resource
' and the file again on every call. Both stores use a Data root holding Projections and Ellipsoids
' sections, whose Projection and Ellipsoid children are keyed by a Name attribute.
Imports System.Xml

Namespace XmlNetistFiles
Public Class XmlFilesPE

    ''' <summary>
    ''' A manifest resource name rather than a file path, resolved through GetManifestResourceStream
    ''' on the executing assembly.
    ''' </summary>
    Private Shared ReadOnly buildInXmlPath As String = "NetistFull.BuildIn.xml"
    ''' <summary>
    ''' Resolved against the application base directory rather than the working directory, so the
    ''' same file is found however the process is started.
    ''' </summary>
    Private Shared ReadOnly customXmlPath As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "EllipsoidsAndProjections/Custom.xml")
    Private buildInDoc As XDocument
    Private customDoc As XDocument
    ''' <summary>
    ''' True only when Custom.xml exists but could not be loaded; SaveCustomXmlDoc checks it so that
    ''' the empty skeleton never replaces that file.
    ''' </summary>
    Private customLoadFailed As Boolean

    ''' <summary>
    ''' Returns a reference to the custom xml document
    ''' </summary>
    Public ReadOnly Property CustomXmlFile As XDocument
        Get
            Return Me.customDoc
        End Get
    End Property

    ''' <summary>
    ''' The built-in document must load successfully, while a missing or unreadable custom file is
    ''' replaced by an empty skeleton, so both documents are always set once construction completes.
    ''' </summary>
    Public Sub New()
        GetBuildInXmlDoc()
        GetCustomXmlDoc()
    End Sub

    Public Sub SaveCustomXmlDoc()
        ' This overwrites the file with the in-memory document. If the file did not exist, that is
        ' the empty skeleton built in GetCustomXmlDoc; an existing file that failed to load is kept.
        If Me.customLoadFailed AndAlso IO.File.Exists(customXmlPath) Then
            Exit Sub
        End If
        Me.customDoc.Save(customXmlPath)
    End Sub
    ''' <summary>
    ''' used to get an embedded resource
    ''' </summary>
    Private Sub GetBuildInXmlDoc()
        Using str = System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(buildInXmlPath)
            Me.buildInDoc = XDocument.Load(str)
        End Using
    End Sub

    Private Sub GetCustomXmlDoc()
        Try
            Me.customDoc = XDocument.Load(customXmlPath)
        Catch ex As Exception
            ' Loading fails both for a missing file and for malformed XML, but only the second
            ' case, where the file exists, blocks later saves.
            Me.customLoadFailed = IO.File.Exists(customXmlPath)
            MsgBox("Invalid File", MsgBoxStyle.Critical, "Xml Files")
            ' The skeleton provides empty Projections and Ellipsoids sections, so Root.Element
            ' lookups in the other methods find their section.
            Dim doc As New XDocument(New XDeclaration("1.0", "utf-8", Nothing))
            Dim data As New XElement("Data")
            Dim projections As New XElement("Projections")
            projections.Add("")
            data.Add(projections)
            Dim ellipsoids As New XElement("Ellipsoids")
            ellipsoids.Add("")
            data.Add(ellipsoids)
            doc.Add(data)
            Me.customDoc = doc
        End Try
    End Sub

    ''' <summary>
    ''' Value names double as section element names, because the other methods call ToString on a
    ''' value and use the result as the element name.
    ''' </summary>
    Public Enum DataType
        Ellipsoids
        Projections
    End Enum

    ''' <summary>
    ''' Stored as list item tags and used as the lookup scope in GetElement: BuiltIn and UserDefined
    ''' each select one document, and All searches both.
    ''' </summary>
    Public Enum BuildType
        BuiltIn
        UserDefined
        All
    End Enum


    Public Function AllProjectionsToListView() As ListViewItem()
        Dim list As New List(Of ListViewItem)
        ' Each row holds name, type and origin, with built-in rows placed before custom ones; the
        ' Tag records which document the row came from.
        list.AddRange(Me.buildInDoc.Root.Element("Projections").Elements.Select(Function(x) New ListViewItem(New String() {x.Attribute("Name").Value, x.Attribute("Type").Value, "Built In"}) With {.Tag = BuildType.BuiltIn}))
        list.AddRange(Me.customDoc.Root.Element("Projections").Elements.Select(Function(x) New ListViewItem(New String() {x.Attribute("Name").Value, x.Attribute("Type").Value, "User Defined"}) With {.Tag = BuildType.UserDefined}))
        Return list.ToArray()
    End Function


    Public Function CustomProjectionToListItem(projection As XProjection) As ListViewItem
        ' Builds the same row shape as AllProjectionsToListView, so a newly added projection can
        ' go into the list without a reload.
        Return New ListViewItem(New String() {projection.ProjectionName, projection.ProjectionType.ToString(), "User Defined"}) With {.Tag = BuildType.UserDefined}
    End Function

    Public Function AllEllipsoidsToListView() As ListViewItem()

        Dim list As New List(Of ListViewItem)
        ' Ellipsoid rows have two columns, name and origin, and carry the same BuildType tags as
        ' the projection rows.
        list.AddRange(Me.buildInDoc.Root.Element("Ellipsoids").Elements.Select(Function(x) New ListViewItem(New String() {x.Attribute("Name").Value, "Built In"}) With {.Tag = BuildType.BuiltIn}))
        list.AddRange(Me.customDoc.Root.Element("Ellipsoids").Elements.Select(Function(x) New ListViewItem(New String() {x.Attribute("Name").Value, "User Defined"}) With {.Tag = BuildType.UserDefined}))
        Return list.ToArray()

    End Function

    Public Function CustomEllipsoidToListItem(ellipsoid As XEllipsoid) As ListViewItem
        Return New ListViewItem(New String() {ellipsoid.EllipsoidName, "User Defined"}) With {.Tag = BuildType.UserDefined}
    End Function

    Public Function CheckIfExists(name As String, datatype As DataType) As Boolean
        ' Matches case-insensitively across both documents, so a custom name that differs from a
        ' built-in name only in case still counts as taken. Union compares XElements by reference,
        ' so no element is dropped.
        Return Me.buildInDoc.Root.Element(datatype.ToString()).Elements().Union(
               Me.customDoc.Root.Element(datatype.ToString()).Elements()).Any(Function(x) String.Equals(x.Attribute("Name").Value, name, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Unlike CheckIfExists, the name match is exact and case-sensitive. With All, built-in
    ''' elements come first, so a built-in element wins over a custom one with the same name;
    ''' UserDefined falls to Case Else. Returns Nothing when no element matches.
    ''' </summary>
    Public Function GetElement(name As String, dataType As DataType, Optional buildType As BuildType = BuildType.All) As XElement
        Dim e As XElement
        Select Case buildType
            Case XmlFilesPE.BuildType.All
                e = Me.buildInDoc.Root.Element(dataType.ToString()).Elements().Union(
               Me.customDoc.Root.Element(dataType.ToString()).Elements()).FirstOrDefault(Function(x) x.Attribute("Name").Value = name)
            Case XmlFilesPE.BuildType.BuiltIn
                e = Me.buildInDoc.Root.Element(dataType.ToString()).Elements().FirstOrDefault(Function(x) x.Attribute("Name").Value = name)
            Case Else
                e = Me.customDoc.Root.Element(dataType.ToString()).Elements().FirstOrDefault(Function(x) x.Attribute("Name").Value = name)
        End Select
        Return e
    End Function

    ''' <summary>
    ''' Streams the resource and then the file instead of using loaded documents, so it can be
    ''' called without an instance.
    ''' </summary>
    Public Shared Function GetElementDirectly(name As String, dataType As DataType) As XElement

        'Returns a built in element from xml file
        Dim result As XElement = Nothing
        Dim elementName As String
        If dataType = XmlFilesPE.DataType.Ellipsoids Then
            elementName = "Ellipsoid"
        Else
            elementName = "Projection"
        End If

        Using str = System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(buildInXmlPath)
            Using reader = XmlReader.Create(str)
                reader.MoveToContent()
                ' Moves forward to the section element and then to its first child with the
                ' singular name; the loop then tests each sibling's Name attribute in turn.
                reader.ReadToFollowing(dataType.ToString())
                reader.ReadToDescendant(elementName)
                Do
                    If reader.GetAttribute("Name") = name Then
                        ' XNode.ReadFrom consumes the whole element, and the loop exits
                        ' immediately after it.
                        result = DirectCast(XNode.ReadFrom(reader), XElement)
                        Exit Do
                    End If
                Loop While reader.ReadToNextSibling(elementName)
            End Using
        End Using

        If result IsNot Nothing Then Return result

        'Returns a element from Custom Xml If Not in Buildin file
        Using strr As New IO.StreamReader(customXmlPath)
            Using reader = XmlReader.Create(strr)
                reader.MoveToContent()
                reader.ReadToFollowing(dataType.ToString())
                reader.ReadToDescendant(elementName)
                Do
                    If reader.GetAttribute("Name") = name Then
                        result = DirectCast(XNode.ReadFrom(reader), XElement)
                        Exit Do
                    End If
                Loop While reader.ReadToNextSibling(elementName)
            End Using
        End Using

        If result IsNot Nothing Then Return result

        Return Nothing

    End Function

    ''' <summary>
    ''' Returns two lists, projection names at index 0 and ellipsoid names at index 1, with built-in
    ''' names before custom ones and duplicates kept.
    ''' </summary>
    Public Shared Function GetAllNamesForOptions() As List(Of String)()
        'Returns in an array of List of string both for built-in and user defined
        Dim projections As New List(Of String)
        Dim ellipsoids As New List(Of String)

        Using str = System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(buildInXmlPath)
            Using reader = XmlReader.Create(str)
                reader.MoveToContent()

                'Projections
                reader.ReadToFollowing("Projections")
                ' ReadToDescendant returns False for an empty section, so each loop body runs only
                ' when the section has at least one element.
                If reader.ReadToDescendant("Projection") Then
                    Do
                        ' A built-in projection without a Name attribute adds an empty string,
                        ' while the other three loops add Nothing in that case.
                        projections.Add(If(reader.GetAttribute("Name"), ""))
                    Loop While reader.ReadToNextSibling("Projection")
                End If

                'Ellipsoids
                reader.ReadToFollowing("Ellipsoids")
                ' The reader only moves forward, so Ellipsoids are found only if that section
                ' comes after Projections in the document.
                If reader.ReadToDescendant("Ellipsoid") Then
                    Do
                        ellipsoids.Add(reader.GetAttribute("Name"))
                    Loop While reader.ReadToNextSibling("Ellipsoid")
                End If
            End Using
        End Using

        ' Custom names are read only when the file exists, unlike GetElementDirectly, which opens
        ' the file whenever the resource has no match.
        If IO.File.Exists(customXmlPath) Then
            Using strr As New IO.StreamReader(customXmlPath)
                Using reader = XmlReader.Create(strr)
                    reader.MoveToContent()

                    'Projections
                    reader.ReadToFollowing("Projections")
                    If reader.ReadToDescendant("Projection") Then
                        Do
                            projections.Add(reader.GetAttribute("Name"))
                        Loop While reader.ReadToNextSibling("Projection")
                    End If


                    'Ellipsoids
                    reader.ReadToFollowing("Ellipsoids")
                    If reader.ReadToDescendant("Ellipsoid") Then
                        Do
                            ellipsoids.Add(reader.GetAttribute("Name"))
                        Loop While reader.ReadToNextSibling("Ellipsoid")
                    End If
                End Using
            End Using
        End If

        Return {projections, ellipsoids}

    End Function

End Class
End Namespace

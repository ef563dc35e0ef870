' Reads a specs XML file whose root element is Specs: its first child holds lap spec records and
' its second holds monitor spec records, and each record's child elements are its fields. The
' header methods return the element names of a section's first record. The data methods flatten
' every record's field texts into one ArrayList, with a NewItem marker before each record. Every
' call reloads the file from the constructor's path; with an empty path every method returns an
' empty list.
Imports System.Xml

Public Class ReadSpecs

    Private Path As String
    Public Sub New(ByVal xmlPath As String)
        Me.Path = xmlPath
    End Sub

    Public Sub New()
        Me.Path = ""
    End Sub


    Public Function GetLapSpecsHeader() As ArrayList

        Dim arList As New ArrayList

        If Path <> "" Then
            Dim DOM As New XmlDocument
            ' With no resolver, Load does not fetch external DTDs or entities that the file refers
            ' to.
            DOM.XmlResolver = Nothing

            DOM.Load(Me.Path)
            Dim root As XmlElement = DOM.DocumentElement
            ' This is an absolute XPath, so it finds the document element only when that element
            ' is named Specs; otherwise the list is empty and Item(0) throws.
            Dim nodes As XmlNodeList = root.SelectNodes("/Specs")

            ' The first lap record's element names serve as the headers for all lap records.
            Dim lapSpecNode As XmlNode = nodes.Item(0).ChildNodes(0).FirstChild
            Dim i As Integer = 0

            Dim Elements As XmlNodeList = lapSpecNode.ChildNodes
            Dim n As Integer = 0

            For n = 0 To Elements.Count - 1
                arList.Add(Elements(n).Name)
            Next n

        End If

        Return arList

    End Function

    Public Function GetLapSpecs() As ArrayList

        Dim arList As New ArrayList

        If Path <> "" Then
            Dim DOM As New XmlDocument
            DOM.XmlResolver = Nothing
            DOM.Load(Me.Path)
            Dim root As XmlElement = DOM.DocumentElement
            Dim nodes As XmlNodeList = root.SelectNodes("/Specs")
            Dim events As XmlNodeList = nodes.Item(0).ChildNodes(0).ChildNodes
            Dim Index As Integer = 0

            While Index < events.Count
                Dim Elements As XmlNodeList = events(Index).ChildNodes
                Dim i As Integer = 0
                ' The marker lets callers split the flat list back into records: two records with
                ' fields A,B and C,D give NewItem, A, B, NewItem, C, D.
                arList.Add("NewItem")
                For i = 0 To Elements.Count - 1
                    ' InnerText gives plain text, as the monitor values do.
                    arList.Add(Elements(i).InnerText)
                Next i
                Index = Index + 1

            End While
        End If
        Return arList
    End Function

    Public Function GetMonitorSpecs() As ArrayList

        Dim arList As New ArrayList

        If Path <> "" Then
            Dim DOM As New XmlDocument
            DOM.XmlResolver = Nothing

            DOM.Load(Path)
            Dim root As XmlElement = DOM.DocumentElement
            Dim nodes As XmlNodeList = root.SelectNodes("/Specs")

            ' ChildNodes(1) is the root's second child, so the monitor section has to come
            ' directly after the lap section.
            Dim monitorSpecs As XmlNodeList = nodes.Item(0).ChildNodes(1).ChildNodes
            Dim Index As Integer = 0

            While Index < monitorSpecs.Count

                Dim Elements As XmlNodeList = monitorSpecs(Index).ChildNodes
                Dim i As Integer = 0
                arList.Add("NewItem")

                For i = 0 To Elements.Count - 1
                    arList.Add(Elements(i).InnerText)
                Next i
                Index = Index + 1
            End While
        End If
        Return arList

    End Function

    Public Function GetMonitorSpecsHeader() As ArrayList

        Dim arList As New ArrayList

        If Path <> "" Then

            Dim DOM As New XmlDocument
            DOM.XmlResolver = Nothing
            DOM.Load(Me.Path)
            Dim root As XmlElement = DOM.DocumentElement
            Dim nodes As XmlNodeList = root.SelectNodes("/Specs")

            Dim monitorSpecs As XmlNode = nodes.Item(0).ChildNodes(1).FirstChild
            Dim i As Integer = 0

            Dim Elements As XmlNodeList = monitorSpecs.ChildNodes
            Dim n As Integer = 0

            For n = 0 To Elements.Count - 1
                arList.Add(Elements(n).Name)
            Next n
        End If

        Return arList

    End Function

End Class

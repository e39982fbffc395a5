' Helpers for building XmlDocument trees and reading values back out of them. New nodes are
' created through the target node's OwnerDocument, because a node can only be appended within the
' document that made it. ImportChild copies nodes in from other documents. The readers return a
' default or an empty string when an attribute or path is missing.
Imports System.Xml

Public Class XMLUtils

    Public Function CreateDocument(ByVal istrRootNode As String, ByVal istrID As String) As XmlDocument
        Dim _doc As New XmlDocument
        ' The root is built as markup text, so the name and id must form valid XML for LoadXml; an
        ' empty id leaves the attribute out.
        _doc.LoadXml("<" & istrRootNode & IIf(istrID <> "", " id=""" & istrID & """", "") & ">" & vbCrLf & "</" & istrRootNode & ">")
        Return _doc
    End Function

    Public Function CreateChildNode(ByRef xNode As XmlNode, ByVal istrChildName As String, ByVal istrID As String) As XmlNode
        Dim xChildNode As XmlNode = xNode.OwnerDocument.CreateElement(istrChildName)
        If istrID <> "" Then AddAttribute(xChildNode, "id", istrID)
        ' Returns the appended child so callers can nest further children under it.
        Return xNode.AppendChild(xChildNode)
    End Function

    Public Sub AddAttribute(ByRef xNode As XmlNode, ByVal strAttributeName As String, ByVal strValue As String)
        Dim xAttr As XmlAttribute = xNode.OwnerDocument.CreateAttribute(strAttributeName)
        xAttr.Value = strValue
        xNode.Attributes.Append(xAttr)
    End Sub

    Public Sub AppendCDataNode(ByRef xNode As XmlNode, ByVal strElementName As String, ByVal strValue As String)
        Dim xChildNode As XmlNode
        Dim xCDataNode As XmlNode

        xChildNode = xNode.OwnerDocument.CreateNode(XmlNodeType.Element, strElementName, "")

        ' The CDATA section keeps markup characters in the value literal rather than escaped.
        xCDataNode = xNode.OwnerDocument.CreateCDataSection(strValue)

        xChildNode.AppendChild(xCDataNode)
        xNode.AppendChild(xChildNode)
    End Sub
    Public Sub AppendNode(ByRef xNode As XmlNode, ByVal strElementName As String, ByVal strValue As String)
        Dim xChildNode As XmlNode
        Dim xCNode As XmlNode
        xChildNode = xNode.OwnerDocument.CreateNode(XmlNodeType.Element, strElementName, "")
        xCNode = xNode.OwnerDocument.CreateTextNode(strValue)
        xChildNode.AppendChild(xCNode)
        xNode.AppendChild(xChildNode)
    End Sub
    Public Function ImportChild(ByVal xNodeParent As XmlNode, ByVal xNodeChild As XmlNode) As XmlNode
        ' Makes a deep copy into the parent's document, because a node owned by another document
        ' can't be appended directly.
        Dim xNewElement As XmlNode = xNodeParent.OwnerDocument.ImportNode(xNodeChild, True)
        Return xNodeParent.AppendChild(xNewElement)
    End Function
    Public Function GetAttr(ByVal objNode As XmlNode, ByVal strAttribute As String, Optional ByVal DefaultValue As String = "") As String
        Try
            ' A missing attribute makes GetNamedItem return Nothing, and the resulting exception
            ' is caught so DefaultValue is returned.
            Return objNode.Attributes.GetNamedItem(strAttribute).Value
        Catch
            Return DefaultValue
        Finally
        End Try

    End Function
    Public Function GetAttrLong(ByVal objNode As XmlNode, ByVal strAttribute As String, ByVal iDefault As Long) As Long
        Dim strVal As String = GetAttr(objNode, strAttribute)
        ' IsNumeric accepts decimals, so "12.7" comes back as 13 after CLng rounds.
        If IsNumeric(strVal) Then
            Return CLng(strVal)
        Else
            Return iDefault
        End If
    End Function

    Public Function GetValue(ByVal objNode As XmlNode, ByVal strXPath As String) As String
        Dim xNodeList As XmlNodeList = objNode.SelectNodes(strXPath)
        If xNodeList.Count > 0 Then
            ' Returns the first match's own Value: text for an attribute path such as
            ' subtitles/@type, but Nothing for an element.
            Return objNode.SelectSingleNode(strXPath).Value
        End If
        Return ""
    End Function

    Public Function GetInnerText(ByVal objNode As XmlNode, ByVal strXPath As String) As String
        Dim xNodeList As XmlNodeList = objNode.SelectNodes(strXPath)
        If xNodeList.Count > 0 Then
            ' InnerText joins the text of all descendants of the first match.
            Return objNode.SelectSingleNode(strXPath).InnerText
        End If
        Return ""
    End Function


End Class

' Stand-in for the Taobao open platform SDK (Top.Api): only the members this program calls, written from its callers.
Imports System.Net
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Top.Api.Util

Namespace Top.Api
    Public MustInherit Class TopResponse
        ''' <summary>
        ''' Only this flag is kept here, while the SDK's TopResponse also carries the error code,
        ''' the error message and the raw response body.
        ''' </summary>
        <JsonIgnore> Public Property IsError As Boolean
    End Class

    Public MustInherit Class TopRequest(Of T As TopResponse)
        Public MustOverride ReadOnly Property ApiName As String
        Public MustOverride Function GetParameters() As IDictionary(Of String, String)
    End Class

    Public Interface ITopClient
        Function Execute(Of T As {TopResponse, New})(request As TopRequest(Of T)) As T
    End Interface

    Public Class DefaultTopClient
        Implements ITopClient
        Private ReadOnly _serverUrl, _appKey, _appSecret As String

        Public Sub New(serverUrl As String, appKey As String, appSecret As String)
            _serverUrl = serverUrl : _appKey = appKey : _appSecret = appSecret
        End Sub

        Public Function Execute(Of T As {TopResponse, New})(request As TopRequest(Of T)) As T Implements ITopClient.Execute
            Try
                Dim p As New Dictionary(Of String, String) From {
                    {"method", request.ApiName}, {"app_key", _appKey}, {"timestamp", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")},
                    {"format", "json"}, {"v", "2.0"}, {"sign_method", "md5"}}
                For Each kv In request.GetParameters()
                    If Not String.IsNullOrEmpty(kv.Value) Then p(kv.Key) = kv.Value
                Next
                p("sign") = TopUtils.SignTopRequest(p, _appSecret)
                Dim body = String.Join("&", p.Select(Function(kv) kv.Key & "=" & Uri.EscapeDataString(kv.Value)))
                Dim json As String
                Using wc As New WebClient()
                    wc.Encoding = Encoding.UTF8
                    wc.Headers(HttpRequestHeader.ContentType) = "application/x-www-form-urlencoded;charset=utf-8"
                    json = wc.UploadString(_serverUrl, "POST", body)
                End Using
                Dim root = JObject.Parse(json)
                Dim key = request.ApiName.Replace("taobao.", "").Replace(".", "_") & "_response"
                If root(key) Is Nothing OrElse root("error_response") IsNot Nothing Then Return New T With {.IsError = True}
                Return root(key).ToObject(Of T)()
            Catch ex As Exception
                Return New T With {.IsError = True}
            End Try
        End Function
    End Class

    ' Reads {"x": {"y": [..]}} (the API's wrapped lists) as the inner array.
    Friend Class WrappedListConverter
        Inherits JsonConverter
        Public Overrides Function CanConvert(objectType As Type) As Boolean
            Return True
        End Function
        Public Overrides Function ReadJson(reader As JsonReader, objectType As Type, existingValue As Object, serializer As JsonSerializer) As Object
            Dim token = JToken.Load(reader)
            If token.Type = JTokenType.Object Then token = If(CType(token, JObject).Properties().FirstOrDefault()?.Value, New JArray())
            Return token.ToObject(objectType, serializer)
        End Function
        Public Overrides Sub WriteJson(writer As JsonWriter, value As Object, serializer As JsonSerializer)
            Throw New NotSupportedException()
        End Sub
    End Class
End Namespace

Namespace Top.Api.Util
    Public NotInheritable Class TopUtils
        Public Shared Function SignTopRequest(parameters As IDictionary(Of String, String), secret As String) As String
            Dim sb As New StringBuilder(secret)
            For Each kv In parameters.OrderBy(Function(x) x.Key, StringComparer.Ordinal)
                sb.Append(kv.Key).Append(kv.Value)
            Next
            sb.Append(secret)
            Using h = System.Security.Cryptography.MD5.Create()
                Return String.Concat(h.ComputeHash(Encoding.UTF8.GetBytes(sb.ToString())).Select(Function(b) b.ToString("X2")))
            End Using
        End Function
    End Class
End Namespace

Namespace Top.Api.Domain
    Public Class Item
        <JsonProperty("num_iid")> Public Property NumIid As Long
        <JsonProperty("nick")> Public Property Nick As String
        <JsonProperty("approve_status")> Public Property ApproveStatus As String
    End Class

    Public Class TaobaokeItem
        <JsonProperty("num_iid")> Public Property NumIid As Long
        <JsonProperty("title")> Public Property Title As String
        <JsonProperty("nick")> Public Property Nick As String
        <JsonProperty("pic_url")> Public Property PicUrl As String
        <JsonProperty("price")> Public Property Price As String
        <JsonProperty("click_url")> Public Property ClickUrl As String
        <JsonProperty("shop_click_url")> Public Property ShopClickUrl As String
    End Class

    Public Class TaobaokeItemDetail
        <JsonProperty("item")> Public Property Item As Item
        <JsonProperty("click_url")> Public Property ClickUrl As String
        <JsonProperty("shop_click_url")> Public Property ShopClickUrl As String
    End Class

    Public Class ItemCat
        <JsonProperty("cid")> Public Property Cid As Long
        <JsonProperty("name")> Public Property Name As String
        <JsonProperty("is_parent")> Public Property IsParent As Boolean
    End Class

    Public Class Area
        <JsonProperty("id")> Public Property Id As Long
        <JsonProperty("type")> Public Property Type As Long
        <JsonProperty("name")> Public Property Name As String
        <JsonProperty("parent_id")> Public Property ParentId As Long
    End Class

    Public Class ShopCat
        <JsonProperty("cid")> Public Property Cid As Long
        <JsonProperty("name")> Public Property Name As String
    End Class

    Public Class Shop
        <JsonProperty("sid")> Public Property Sid As Long
        <JsonProperty("title")> Public Property Title As String
        <JsonProperty("desc")> Public Property Desc As String
        <JsonProperty("pic_path")> Public Property PicPath As String
    End Class
End Namespace

Namespace Top.Api.Response
    Public Class TaobaokeItemsGetResponse
        Inherits TopResponse
        <JsonProperty("taobaoke_items"), JsonConverter(GetType(WrappedListConverter))>
        Public Property TaobaokeItems As New List(Of Domain.TaobaokeItem)
    End Class

    Public Class TaobaokeItemsDetailGetResponse
        Inherits TopResponse
        <JsonProperty("taobaoke_item_details"), JsonConverter(GetType(WrappedListConverter))>
        Public Property TaobaokeItemDetails As New List(Of Domain.TaobaokeItemDetail)
    End Class

    Public Class ItemcatsGetResponse
        Inherits TopResponse
        <JsonProperty("item_cats"), JsonConverter(GetType(WrappedListConverter))>
        Public Property ItemCats As New List(Of Domain.ItemCat)
    End Class

    Public Class AreasGetResponse
        Inherits TopResponse
        <JsonProperty("areas"), JsonConverter(GetType(WrappedListConverter))>
        Public Property Areas As New List(Of Domain.Area)
    End Class

    Public Class ShopcatsListGetResponse
        Inherits TopResponse
        <JsonProperty("shop_cats"), JsonConverter(GetType(WrappedListConverter))>
        Public Property ShopCats As New List(Of Domain.ShopCat)
    End Class

    Public Class ShopGetResponse
        Inherits TopResponse
        <JsonProperty("shop")> Public Property Shop As Domain.Shop
    End Class
End Namespace

Namespace Top.Api.Request
    Public Class TaobaokeItemsGetRequest
        Inherits TopRequest(Of Response.TaobaokeItemsGetResponse)
        ''' <summary>
        ''' A bare dictionary of API parameters stands in for the SDK request's typed properties,
        ''' one for each parameter; Execute drops entries whose value is empty.
        ''' </summary>
        Public ReadOnly Property Parameters As New Dictionary(Of String, String)
        Public Overrides ReadOnly Property ApiName As String = "taobao.taobaoke.items.get"
        Public Overrides Function GetParameters() As IDictionary(Of String, String)
            Return Parameters
        End Function
    End Class

    Public Class TaobaokeItemsDetailGetRequest
        Inherits TopRequest(Of Response.TaobaokeItemsDetailGetResponse)
        Public Property Fields As String
        Public Property NumIids As String
        Public Overrides ReadOnly Property ApiName As String = "taobao.taobaoke.items.detail.get"
        Public Overrides Function GetParameters() As IDictionary(Of String, String)
            Return New Dictionary(Of String, String) From {{"fields", Fields}, {"num_iids", NumIids}}
        End Function
    End Class

    Public Class ItemcatsGetRequest
        Inherits TopRequest(Of Response.ItemcatsGetResponse)
        Public Property Fields As String
        Public Property ParentCid As Long
        Public Overrides ReadOnly Property ApiName As String = "taobao.itemcats.get"
        Public Overrides Function GetParameters() As IDictionary(Of String, String)
            Return New Dictionary(Of String, String) From {{"fields", Fields}, {"parent_cid", ParentCid.ToString()}}
        End Function
    End Class

    Public Class AreasGetRequest
        Inherits TopRequest(Of Response.AreasGetResponse)
        Public Property Fields As String
        Public Overrides ReadOnly Property ApiName As String = "taobao.areas.get"
        Public Overrides Function GetParameters() As IDictionary(Of String, String)
            Return New Dictionary(Of String, String) From {{"fields", Fields}}
        End Function
    End Class

    Public Class ShopcatsListGetRequest
        Inherits TopRequest(Of Response.ShopcatsListGetResponse)
        Public Property Fields As String
        Public Overrides ReadOnly Property ApiName As String = "taobao.shopcats.list.get"
        Public Overrides Function GetParameters() As IDictionary(Of String, String)
            Return New Dictionary(Of String, String) From {{"fields", Fields}}
        End Function
    End Class

    Public Class ShopGetRequest
        Inherits TopRequest(Of Response.ShopGetResponse)
        Public Property Fields As String
        Public Property Nick As String
        Public Overrides ReadOnly Property ApiName As String = "taobao.shop.get"
        Public Overrides Function GetParameters() As IDictionary(Of String, String)
            Return New Dictionary(Of String, String) From {{"fields", Fields}, {"nick", Nick}}
        End Function
    End Class
End Namespace

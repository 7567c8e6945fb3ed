' The credit-level icons. Their art is missing: each is a blank placeholder image.
Namespace My.Resources
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Friend Module Resources
        Friend ReadOnly Property _0 As New System.Drawing.Bitmap(16, 16)
        Friend ReadOnly Property _1 As New System.Drawing.Bitmap(16, 16)
        Friend ReadOnly Property _2 As New System.Drawing.Bitmap(16, 16)
        Friend ReadOnly Property _3 As New System.Drawing.Bitmap(16, 16)
        Friend ReadOnly Property _4 As New System.Drawing.Bitmap(16, 16)
        Friend ReadOnly Property _5 As New System.Drawing.Bitmap(16, 16)
        Friend ReadOnly Property _6 As New System.Drawing.Bitmap(16, 16)
        Friend ReadOnly Property _7 As New System.Drawing.Bitmap(16, 16)
        Friend ReadOnly Property _8 As New System.Drawing.Bitmap(16, 16)
        Friend ReadOnly Property _9 As New System.Drawing.Bitmap(16, 16)
        Friend ReadOnly Property _10 As New System.Drawing.Bitmap(16, 16)
        Friend ReadOnly Property _11 As New System.Drawing.Bitmap(16, 16)
        Friend ReadOnly Property _12 As New System.Drawing.Bitmap(16, 16)
        Friend ReadOnly Property _13 As New System.Drawing.Bitmap(16, 16)
        Friend ReadOnly Property _14 As New System.Drawing.Bitmap(16, 16)
        Friend ReadOnly Property _15 As New System.Drawing.Bitmap(16, 16)
        Friend ReadOnly Property _16 As New System.Drawing.Bitmap(16, 16)
        Friend ReadOnly Property _17 As New System.Drawing.Bitmap(16, 16)
        Friend ReadOnly Property _18 As New System.Drawing.Bitmap(16, 16)
        Friend ReadOnly Property _19 As New System.Drawing.Bitmap(16, 16)
    End Module
End Namespace

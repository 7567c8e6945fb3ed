Option Strict On
Option Explicit On


'''<summary>
'''  一个强类型的资源类，用于查找本地化的字符串等。
'''</summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
 Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
Friend Module ResourceStrings

    Private resourceMan As Global.System.Resources.ResourceManager

    Private resourceCulture As Global.System.Globalization.CultureInfo

    ' The images' art is missing: each is a blank placeholder.
    Friend ReadOnly Property 半透明标签情况蓝 As New System.Drawing.Bitmap(16, 16)
    Friend ReadOnly Property 半透明标签情况红 As New System.Drawing.Bitmap(16, 16)
    Friend ReadOnly Property 半透明标签红上 As New System.Drawing.Bitmap(16, 16)
    Friend ReadOnly Property 半透明标签蓝上 As New System.Drawing.Bitmap(16, 16)
    Friend ReadOnly Property Swatch01 As New System.Drawing.Bitmap(16, 16)
    Friend ReadOnly Property Swatch02 As New System.Drawing.Bitmap(16, 16)
    Friend ReadOnly Property Swatch03 As New System.Drawing.Bitmap(16, 16)
    Friend ReadOnly Property Swatch04 As New System.Drawing.Bitmap(16, 16)
    Friend ReadOnly Property Swatch05 As New System.Drawing.Bitmap(16, 16)
    Friend ReadOnly Property Swatch06 As New System.Drawing.Bitmap(16, 16)
    Friend ReadOnly Property Swatch07 As New System.Drawing.Bitmap(16, 16)
    Friend ReadOnly Property Swatch08 As New System.Drawing.Bitmap(16, 16)
    Friend ReadOnly Property Swatch09 As New System.Drawing.Bitmap(16, 16)
    Friend ReadOnly Property Swatch10 As New System.Drawing.Bitmap(16, 16)
    Friend ReadOnly Property Swatch11 As New System.Drawing.Bitmap(16, 16)
    Friend ReadOnly Property Swatch12 As New System.Drawing.Bitmap(16, 16)
    Friend ReadOnly Property Swatch13 As New System.Drawing.Bitmap(16, 16)
    Friend ReadOnly Property Swatch14 As New System.Drawing.Bitmap(16, 16)
    Friend ReadOnly Property Swatch15 As New System.Drawing.Bitmap(16, 16)
    Friend ReadOnly Property Swatch16 As New System.Drawing.Bitmap(16, 16)
    Friend ReadOnly Property Swatch17 As New System.Drawing.Bitmap(16, 16)
    Friend ReadOnly Property Swatch18 As New System.Drawing.Bitmap(16, 16)
    Friend ReadOnly Property Swatch19 As New System.Drawing.Bitmap(16, 16)
    Friend ReadOnly Property Swatch20 As New System.Drawing.Bitmap(16, 16)
    Friend ReadOnly Property dx As New System.Drawing.Bitmap(16, 16)
    Friend ReadOnly Property dw As New System.Drawing.Bitmap(16, 16)
    Friend ReadOnly Property StopImage As New System.Drawing.Bitmap(16, 16)
    Friend ReadOnly Property ConnectImage As New System.Drawing.Bitmap(16, 16)

End Module

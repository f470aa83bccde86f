Option Strict On
Option Explicit On


Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("ExcelMerge.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property Excel合并精灵界面() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Excel合并精灵界面", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 上移1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("上移1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 上移2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("上移2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 下移1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("下移1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 下移2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("下移2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 保存文件夹1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("保存文件夹1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 保存文件夹2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("保存文件夹2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 保存设置1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("保存设置1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 保存设置2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("保存设置2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 停止合并1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("停止合并1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 停止合并2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("停止合并2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 关闭按钮1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("关闭按钮1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 关闭按钮2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("关闭按钮2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 分割按钮1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("分割按钮1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 分割按钮2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("分割按钮2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 删除1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("删除1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 删除2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("删除2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 删除全部1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("删除全部1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 删除全部2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("删除全部2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 单元格汇总1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("单元格汇总1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 单元格汇总2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("单元格汇总2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 合并内容设置1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("合并内容设置1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 合并内容设置2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("合并内容设置2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 合并列设置1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("合并列设置1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 合并列设置2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("合并列设置2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 合并列设置3() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("合并列设置3", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 合并按钮1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("合并按钮1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 合并按钮2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("合并按钮2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 合并方式设置1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("合并方式设置1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 合并方式设置2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("合并方式设置2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 合并行设置1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("合并行设置1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 合并行设置2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("合并行设置2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 完成后的动作1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("完成后的动作1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 完成后的动作2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("完成后的动作2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 导入授权文件1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("导入授权文件1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 导入授权文件2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("导入授权文件2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 导出授权文件1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("导出授权文件1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 导出授权文件2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("导出授权文件2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 工作薄设置1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("工作薄设置1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 工作薄设置2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("工作薄设置2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 工作表设置1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("工作表设置1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 工作表设置2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("工作表设置2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 帮助按钮1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("帮助按钮1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 帮助按钮2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("帮助按钮2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 帮助按钮22() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("帮助按钮22", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 开始合并1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("开始合并1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 开始合并2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("开始合并2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 开始清除宏病毒1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("开始清除宏病毒1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 开始清除宏病毒2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("开始清除宏病毒2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 文件保存设置1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("文件保存设置1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 文件保存设置2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("文件保存设置2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 最小化按钮1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("最小化按钮1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 最小化按钮2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("最小化按钮2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 注册按钮1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("注册按钮1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 注册按钮2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("注册按钮2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 清除宏按钮() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("清除宏按钮", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 清除宏按钮2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("清除宏按钮2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 生成注册文件1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("生成注册文件1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 生成注册文件2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("生成注册文件2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 设置按钮1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("设置按钮1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 设置按钮2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("设置按钮2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 选择文件1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("选择文件1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 选择文件11() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("选择文件11", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 选择文件2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("选择文件2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 选择文件22() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("选择文件22", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 选择文件夹() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("选择文件夹", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 选择文件夹2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("选择文件夹2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 默认设置1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("默认设置1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 默认设置2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("默认设置2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace

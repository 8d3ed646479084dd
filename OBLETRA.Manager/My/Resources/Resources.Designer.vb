Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("OBLETRA.Manager.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property active_button_add_new_device() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("active_button_add_new_device", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AU_1__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AU_1__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AU_10__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AU_10__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AU_11__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AU_11__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AU_13__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AU_13__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AU_14__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AU_14__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AU_15__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AU_15__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AU_2__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AU_2__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AU_20__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AU_20__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AU_200__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AU_200__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AU_201__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AU_201__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AU_22__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AU_22__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AU_23__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AU_23__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AU_24__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AU_24__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AU_3__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AU_3__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AU_30__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AU_30__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AU_32__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AU_32__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AU_33__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AU_33__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AU_34__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AU_34__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AU_37__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AU_37__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AU_38__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AU_38__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AU_39__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AU_39__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AU_44__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AU_44__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AU_7__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AU_7__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AU_70__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AU_70__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AU_72__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AU_72__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AU_73__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AU_73__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AU_76__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AU_76__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AU_78__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AU_78__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AU_9__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AU_9__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AU_90__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AU_90__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AU_92__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AU_92__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AU_94__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AU_94__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AU_95__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AU_95__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AU_99__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AU_99__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property background_gradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("background_gradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bluebar_centre() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bluebar_centre", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bluebar_left() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bluebar_left", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bluebar_right() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bluebar_right", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property channel_9() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("channel_9", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property elvaria_247_logo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("elvaria_247_logo", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property default_button_add_new_device() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("default_button_add_new_device", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property gtk_sort_descending() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("gtk-sort-descending", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property live_preview_icon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("live_preview_icon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property NZ_1__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("NZ_1__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property NZ_10__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("NZ_10__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property NZ_12__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("NZ_12__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property NZ_15__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("NZ_15__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property NZ_16__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("NZ_16__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property NZ_18__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("NZ_18__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property NZ_2__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("NZ_2__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property NZ_22__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("NZ_22__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property NZ_26__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("NZ_26__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property NZ_28__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("NZ_28__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property NZ_3__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("NZ_3__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property NZ_33__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("NZ_33__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property NZ_4__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("NZ_4__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property NZ_5__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("NZ_5__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Placeholder__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Placeholder__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property selection_strand() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("selection_strand", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property selection_strand_greenbar() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("selection_strand_greenbar", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stv() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stv", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property tv_central() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tv_central", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property two_timelines() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("two_timelines", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property UK_1__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("UK_1__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property UK_10__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("UK_10__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property UK_108__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("UK_108__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property UK_12__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("UK_12__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property UK_120__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("UK_120__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property UK_121__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("UK_121__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property UK_122__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("UK_122__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property UK_130__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("UK_130__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property UK_131__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("UK_131__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property UK_132__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("UK_132__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property UK_14__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("UK_14__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property UK_15__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("UK_15__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property UK_19__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("UK_19__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property UK_190__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("UK_190__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property UK_192__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("UK_192__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property UK_193__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("UK_193__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property UK_2__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("UK_2__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property UK_24__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("UK_24__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property UK_28__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("UK_28__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property UK_3__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("UK_3__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property UK_32__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("UK_32__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property UK_37__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("UK_37__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property UK_4__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("UK_4__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property UK_5__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("UK_5__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property UK_6__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("UK_6__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property UK_7__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("UK_7__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property UK_8__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("UK_8__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property UK_9__nogradient() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("UK_9__nogradient", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property utv() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("utv", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property wtv() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("wtv", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace

Option Strict On
Option Explicit On

Imports System

Namespace My.Resources

    ''' <summary>
    ''' A strongly typed resource class for looking up the images and the order template.
    ''' </summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("ZalmeDor.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property weborder() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("weborder", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property mjam_logo() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("mjam_logo", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property NINJAS_Logo_Black() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("NINJAS_Logo_Black", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DeinRestaurant() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DeinRestaurant", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ecaupo() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ecaupo", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property apro() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("apro", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Lieferservice_Posapi() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Lieferservice_Posapi", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Lieferservice() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Lieferservice", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property tallelor() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("tallelor", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property appsmart() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("appsmart", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property hungrylama() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("hungrylama", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property
        Friend ReadOnly Property empty_lieferservice_template() As String
            Get
                Return ResourceManager.GetString("empty_lieferservice_template", resourceCulture)
            End Get
        End Property
    End Module
End Namespace

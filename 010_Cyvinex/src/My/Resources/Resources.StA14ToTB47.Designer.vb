Option Strict On
Option Explicit On

Namespace My.Resources

    Partial Friend Module Resources

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stA14() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stA14", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stA15() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stA15", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stA16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stA16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stA17() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stA17", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stA21() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stA21", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stA22() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stA22", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stA23() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stA23", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stA24() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stA24", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stA25() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stA25", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stA26() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stA26", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stA27() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stA27", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stA30() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stA30", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stA31() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stA31", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stA32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stA32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stA33() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stA33", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stA34() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stA34", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stA35() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stA35", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stA36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stA36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stA37() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stA37", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stA41() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stA41", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stA42() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stA42", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stA43() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stA43", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stA44() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stA44", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stA45() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stA45", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stA46() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stA46", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stA47() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stA47", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stB10() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stB10", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stB11() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stB11", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stB12() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stB12", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stB13() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stB13", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stB14() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stB14", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stB15() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stB15", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stB16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stB16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stB17() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stB17", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stB21() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stB21", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stB22() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stB22", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stB23() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stB23", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stB24() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stB24", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stB25() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stB25", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stB26() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stB26", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stB27() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stB27", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stB30() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stB30", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stB31() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stB31", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stB32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stB32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stB33() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stB33", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stB34() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stB34", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stB35() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stB35", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stB36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stB36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stB37() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stB37", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stB41() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stB41", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stB42() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stB42", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stB43() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stB43", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stB44() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stB44", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stB45() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stB45", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stB46() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stB46", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stB47() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stB47", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TA10() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TA10", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TA11() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TA11", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TA12() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TA12", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TA13() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TA13", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TA14() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TA14", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TA15() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TA15", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TA16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TA16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TA17() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TA17", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TA21() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TA21", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TA22() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TA22", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TA23() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TA23", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TA24() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TA24", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TA25() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TA25", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TA26() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TA26", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TA27() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TA27", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TA30() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TA30", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TA31() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TA31", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TA32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TA32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TA33() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TA33", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TA34() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TA34", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TA35() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TA35", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TA36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TA36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TA37() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TA37", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TA41() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TA41", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TA42() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TA42", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TA43() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TA43", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TA44() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TA44", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TA45() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TA45", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TA46() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TA46", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TA47() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TA47", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TB10() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TB10", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TB11() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TB11", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TB12() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TB12", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TB13() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TB13", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TB14() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TB14", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TB15() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TB15", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TB16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TB16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TB17() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TB17", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TB21() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TB21", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TB22() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TB22", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TB23() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TB23", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TB24() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TB24", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TB25() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TB25", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TB26() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TB26", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TB27() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TB27", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TB30() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TB30", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TB31() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TB31", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TB32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TB32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TB33() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TB33", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TB34() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TB34", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TB35() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TB35", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TB36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TB36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TB37() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TB37", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TB41() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TB41", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TB42() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TB42", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TB43() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TB43", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TB44() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TB44", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TB45() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TB45", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TB46() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TB46", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TB47() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TB47", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace

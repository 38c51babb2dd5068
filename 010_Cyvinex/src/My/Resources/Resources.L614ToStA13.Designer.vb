Namespace My.Resources

    Partial Friend Module Resources

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l614() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l614", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l621() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l621", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l622() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l622", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l623() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l623", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l624() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l624", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l631() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l631", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l632() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l632", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l633() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l633", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l634() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l634", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l641() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l641", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l642() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l642", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l643() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l643", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l644() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l644", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l645() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l645", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l651() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l651", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l652() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l652", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l653() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l653", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l654() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l654", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l655() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l655", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l711() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l711", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l712() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l712", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l713() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l713", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l714() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l714", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l721() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l721", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l722() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l722", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l723() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l723", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l724() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l724", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l731() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l731", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l732() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l732", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l733() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l733", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l734() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l734", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l741() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l741", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l742() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l742", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l743() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l743", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l744() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l744", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l745() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l745", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l751() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l751", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l752() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l752", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l753() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l753", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l754() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l754", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l755() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l755", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l811() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l811", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l812() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l812", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l813() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l813", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l814() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l814", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l821() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l821", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l822() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l822", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l823() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l823", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l824() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l824", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l831() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l831", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l832() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l832", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l833() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l833", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l834() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l834", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l841() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l841", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l842() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l842", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l843() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l843", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l844() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l844", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l845() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l845", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l851() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l851", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l852() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l852", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l853() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l853", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l854() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l854", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property l855() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l855", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SA10() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SA10", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SA11() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SA11", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SA12() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SA12", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SA13() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SA13", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SA14() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SA14", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SA15() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SA15", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SA16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SA16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SA17() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SA17", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SA21() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SA21", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SA22() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SA22", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SA23() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SA23", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SA24() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SA24", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SA25() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SA25", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SA26() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SA26", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SA27() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SA27", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SA30() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SA30", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SA31() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SA31", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SA32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SA32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SA33() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SA33", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SA34() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SA34", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SA35() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SA35", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SA36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SA36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SA37() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SA37", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SA41() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SA41", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SA42() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SA42", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SA43() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SA43", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SA44() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SA44", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SA45() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SA45", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SA46() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SA46", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SA47() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SA47", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SB10() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SB10", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SB11() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SB11", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SB12() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SB12", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SB13() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SB13", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SB14() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SB14", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SB15() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SB15", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SB16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SB16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SB17() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SB17", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SB21() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SB21", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SB22() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SB22", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SB23() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SB23", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SB24() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SB24", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SB25() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SB25", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SB26() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SB26", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SB27() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SB27", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SB30() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SB30", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SB31() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SB31", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SB32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SB32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SB33() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SB33", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SB34() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SB34", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SB35() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SB35", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SB36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SB36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SB37() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SB37", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SB41() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SB41", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SB42() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SB42", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SB43() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SB43", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SB44() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SB44", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SB45() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SB45", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SB46() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SB46", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SB47() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SB47", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stA10() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stA10", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stA11() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stA11", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stA12() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stA12", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stA13() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stA13", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace

Namespace My.Resources
    
    '''<summary>
    '''  一个强类型的资源类，用于查找本地化的字符串等。
    '''</summary>
    Partial Friend Module Resources
        
        Friend ReadOnly Property c36() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("c36", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property c37() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("c37", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property c38() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("c38", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property c41() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("c41", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property c42() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("c42", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property c43() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("c43", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property c44() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("c44", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property c45() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("c45", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property c46() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("c46", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property c47() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("c47", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property c48() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("c48", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CA10() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CA10", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CA11() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CA11", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CA12() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CA12", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CA13() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CA13", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CA14() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CA14", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CA15() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CA15", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CA16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CA16", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CA17() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CA17", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CA21() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CA21", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CA22() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CA22", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CA23() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CA23", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CA24() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CA24", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CA25() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CA25", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CA26() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CA26", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CA27() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CA27", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CA30() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CA30", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CA31() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CA31", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CA32() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CA32", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CA33() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CA33", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CA34() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CA34", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CA35() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CA35", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CA36() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CA36", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CA37() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CA37", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CA41() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CA41", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CA42() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CA42", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CA43() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CA43", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CA44() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CA44", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CA45() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CA45", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CA46() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CA46", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CA47() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CA47", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CB10() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CB10", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CB11() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CB11", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CB12() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CB12", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CB13() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CB13", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CB14() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CB14", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CB15() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CB15", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CB16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CB16", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CB17() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CB17", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CB21() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CB21", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CB22() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CB22", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CB23() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CB23", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CB24() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CB24", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CB25() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CB25", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CB26() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CB26", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CB27() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CB27", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CB30() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CB30", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CB31() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CB31", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CB32() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CB32", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CB33() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CB33", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CB34() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CB34", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CB35() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CB35", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CB36() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CB36", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CB37() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CB37", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CB41() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CB41", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CB42() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CB42", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CB43() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CB43", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CB44() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CB44", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CB45() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CB45", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CB46() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CB46", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CB47() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CB47", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property D1() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("D1", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property d11() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("d11", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property d12() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("d12", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property d13() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("d13", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property d14() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("d14", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property d15() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("d15", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property d16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("d16", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property d17() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("d17", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property d18() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("d18", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property D2() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("D2", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property d21() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("d21", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property d22() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("d22", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property d23() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("d23", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property d24() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("d24", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property d25() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("d25", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property d26() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("d26", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property d27() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("d27", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property d28() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("d28", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property D3() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("D3", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property d31() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("d31", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property d32() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("d32", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property d33() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("d33", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property d34() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("d34", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property d35() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("d35", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property d36() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("d36", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property d37() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("d37", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property d38() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("d38", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property d41() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("d41", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property d42() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("d42", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property d43() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("d43", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property d44() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("d44", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property d45() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("d45", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property d46() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("d46", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property d47() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("d47", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property d48() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("d48", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property e11() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("e11", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property e12() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("e12", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property e13() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("e13", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property e14() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("e14", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property e15() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("e15", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property e16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("e16", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property e17() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("e17", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property e18() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("e18", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property e21() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("e21", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property e22() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("e22", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property e23() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("e23", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property e24() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("e24", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property e25() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("e25", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property e26() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("e26", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property e27() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("e27", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property e28() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("e28", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property e31() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("e31", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property e32() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("e32", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property e33() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("e33", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property e34() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("e34", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property e35() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("e35", resourceCulture),System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace

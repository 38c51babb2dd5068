Namespace My.Resources

    Friend Module Resources

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property l231() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l231", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l232() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l232", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l233() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l233", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l234() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l234", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l241() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l241", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l242() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l242", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l243() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l243", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l244() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l244", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l245() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l245", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l251() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l251", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l252() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l252", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l253() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l253", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l254() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l254", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l255() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l255", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l261() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l261", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l262() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l262", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l263() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l263", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l264() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l264", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l265() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l265", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l271() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l271", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l272() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l272", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l273() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l273", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l274() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l274", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l275() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l275", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l281() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l281", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l282() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l282", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l283() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l283", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l284() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l284", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l285() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l285", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l311() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l311", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l312() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l312", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l313() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l313", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l314() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l314", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l321() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l321", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l322() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l322", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l323() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l323", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l324() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l324", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l331() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l331", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l332() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l332", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l333() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l333", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l334() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l334", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l341() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l341", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l342() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l342", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l343() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l343", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l344() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l344", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l345() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l345", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l351() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l351", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l352() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l352", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l353() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l353", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l354() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l354", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l355() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l355", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l361() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l361", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l362() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l362", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l363() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l363", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l364() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l364", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l365() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l365", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l371() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l371", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l372() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l372", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l373() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l373", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l374() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l374", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l375() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l375", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l381() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l381", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l382() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l382", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l383() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l383", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l384() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l384", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l385() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l385", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l411() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l411", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l412() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l412", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l413() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l413", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l414() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l414", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l421() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l421", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l422() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l422", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l423() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l423", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l424() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l424", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l431() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l431", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l432() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l432", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l433() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l433", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l434() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l434", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l441() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l441", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l442() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l442", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l443() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l443", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l444() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l444", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l445() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l445", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l451() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l451", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l452() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l452", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l453() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l453", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l454() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l454", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l455() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l455", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l461() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l461", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l462() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l462", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l463() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l463", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l464() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l464", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l465() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l465", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l471() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l471", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l472() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l472", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l473() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l473", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l474() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l474", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l475() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l475", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l481() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l481", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l482() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l482", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l483() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l483", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l484() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l484", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l485() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l485", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l511() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l511", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l512() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l512", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l513() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l513", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l514() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l514", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l521() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l521", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l522() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l522", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l523() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l523", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l524() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l524", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l531() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l531", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l532() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l532", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l533() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l533", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l534() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l534", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l541() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l541", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l542() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l542", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l543() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l543", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l544() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l544", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l545() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l545", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l551() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l551", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l552() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l552", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l553() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l553", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l554() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l554", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l555() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l555", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l611() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l611", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l612() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l612", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property l613() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("l613", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace

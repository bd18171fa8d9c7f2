Imports modEntities

<Collection("db")>
Public Class CoreTests

    <Fact>
    Public Sub ParameterStoresItsDefaultThenReturnsTheStoredValue()
        Db.Limpiar("parametro")

        Assert.Equal("https://slack.com/api/", cfg_Configuracion.Param_SLACK_URL_BASE)
        Assert.Equal("https://slack.com/api/", Db.Valor("SELECT valor FROM parametro WHERE nombre = 'SLACK_URL_BASE'"))
        Assert.Equal("7", parametro.GetValor("DIAS PRUEBA", "7", "Dias de prueba", ClsEnumerados.Acceso.ADMINISTRADOR, "PRUEBA"))
        Assert.Equal(1L, CLng(Db.Valor("SELECT COUNT(*) FROM parametro WHERE nombre = 'DIAS PRUEBA' AND grupo = 'PRUEBA'")))

        Dim p = parametro.ObtenerParametro("SLACK_URL_BASE", 0)
        p.valor = "http://127.0.0.1:1/slack/"
        p.Update(ClsVariablesSesion.Instancia.getConn, Nothing)
        parametro.SetValor("DIAS PRUEBA", "9", "Dias de prueba", 0, ClsEnumerados.Acceso.ADMINISTRADOR, "PRUEBA")
        ClsEnumerados.Instancia.lstParametros = Nothing

        Assert.Equal("http://127.0.0.1:1/slack/", cfg_Configuracion.Param_SLACK_URL_BASE)
        Assert.Equal("9", parametro.GetValor("DIAS PRUEBA", "7", "Dias de prueba"))
        Assert.Equal(1L, CLng(Db.Valor("SELECT COUNT(*) FROM parametro WHERE nombre = 'DIAS PRUEBA'")))
        Assert.True(cfg_Configuracion.Param_MP_EXPIRACION_USER_KEY = 180 AndAlso Not cfg_Configuracion.Param_USA_WEBSERVICE_FOTOS)
    End Sub

    <Fact>
    Public Sub SessionTransactionCommitsAndRollsBack()
        Db.Limpiar("parametro")
        Dim sesion = ClsVariablesSesion.Instancia

        sesion.IniciarTrn()
        parametro.GetValor("GUARDADO", "1", "")
        sesion.getTrn.Commit()
        Assert.Equal(1L, CLng(Db.Valor("SELECT COUNT(*) FROM parametro WHERE nombre = 'GUARDADO'")))

        sesion.IniciarTrn()
        parametro.GetValor("DESCARTADO", "1", "")
        Assert.Equal(1L, CLng(Db.Valor("SELECT COUNT(*) FROM parametro WHERE nombre = 'DESCARTADO'")))
        sesion.getTrn.Rollback()

        Assert.Equal(1L, CLng(Db.Valor("SELECT COUNT(*) FROM parametro WHERE nombre = 'GUARDADO'")))
        Assert.Equal(0L, CLng(Db.Valor("SELECT COUNT(*) FROM parametro WHERE nombre = 'DESCARTADO'")))
    End Sub

End Class

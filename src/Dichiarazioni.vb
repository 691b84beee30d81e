' Holds five shared OrmDb instances through which the program runs its queries: one for the main
' database and one each for the Tarsu, Catasto, Docfa and Gallarex products. The instances exist
' from class load, but their dialect, database name and password are set only by the two
' initializers. The main one takes its values from the current product configuration and license,
' and the product ones from ProductConnection and ProductSettings for each product type. All five
' are set to the SQLite dialect.
Imports Orm.Data
Imports LicenseManager


Public Class Dichiarazioni

    Public Shared DB As New OrmDb
    Public Shared DBTarsu As New OrmDb
    Public Shared DBCatasto As New OrmDb
    Public Shared DBDocfa As New OrmDb
    Public Shared DBGallarex As New OrmDb

    Public Shared Sub InizializzaConnessioneDatabase()
        DB.TipoDialettoSQL = OrmDb.SqlDialetto.Sqlite
        DB.NomeDataBase = LicenseManager.ProductConfiguration.Current.NomeDatabase

        DB.Password = License.CurrentProductInfo.DatabasePassword
    End Sub

    Public Shared Sub InizializzaConnessioneDatabaseProdotti()
        DBTarsu.TipoDialettoSQL = OrmDb.SqlDialetto.Sqlite
        DBTarsu.NomeDataBase = ProductConnection.GetProductConnection(LicenseManager.ProductInfo.ProductType.Tarsu)
        DBTarsu.Password = ProductSettings.Current.GetProductInfo(LicenseManager.ProductInfo.ProductType.Tarsu).DatabasePassword

        DBCatasto.TipoDialettoSQL = OrmDb.SqlDialetto.Sqlite
        DBCatasto.NomeDataBase = LicenseManager.ProductConnection.GetProductConnection(LicenseManager.ProductInfo.ProductType.Catasto)
        DBCatasto.Password = ProductSettings.Current.GetProductInfo(LicenseManager.ProductInfo.ProductType.Catasto).DatabasePassword

        DBDocfa.TipoDialettoSQL = OrmDb.SqlDialetto.Sqlite
        DBDocfa.NomeDataBase = LicenseManager.ProductConnection.GetProductConnection(LicenseManager.ProductInfo.ProductType.Docfa)
        DBDocfa.Password = ProductSettings.Current.GetProductInfo(LicenseManager.ProductInfo.ProductType.Docfa).DatabasePassword


        DBGallarex.TipoDialettoSQL = OrmDb.SqlDialetto.Sqlite
        DBGallarex.NomeDataBase = ProductConnection.GetProductConnection(LicenseManager.ProductInfo.ProductType.Gallarex)
        DBGallarex.Password = ProductSettings.Current.GetProductInfo(LicenseManager.ProductInfo.ProductType.Gallarex).DatabasePassword

    End Sub
End Class

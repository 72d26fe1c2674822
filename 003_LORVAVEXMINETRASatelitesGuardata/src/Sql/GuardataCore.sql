-- Tables of Guardata.Core's own classes, in plain SQL that SQL Server and SQLite both accept.
-- Every book header table is keyed by NUM_DOC; a negative NUM_DOC marks a soft-deleted row.

-- SAT catalogs (DataLayer.CatalogoSAT)
CREATE TABLE c_Estado_ENC (NUM_DOC INT NOT NULL, c_Estado NVARCHAR(10), c_Pais NVARCHAR(10), NombreEstado NVARCHAR(150));
CREATE TABLE c_Municipio_ENC (NUM_DOC INT NOT NULL, c_Estado NVARCHAR(10), c_Municipio NVARCHAR(10), Descripcion NVARCHAR(150));
CREATE TABLE c_Localidad_ENC (NUM_DOC INT NOT NULL, c_Estado NVARCHAR(10), c_Localidad NVARCHAR(10), Descripcion NVARCHAR(250));
CREATE TABLE c_CodigoPostal_ENC (NUM_DOC INT NOT NULL, c_CodigoPostal NVARCHAR(10), c_Estado NVARCHAR(10), c_Localidad NVARCHAR(10), c_Municipio NVARCHAR(10), EstimuloFranjaFronteriza BIT);

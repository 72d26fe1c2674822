-- Tables of the interface's own classes, in plain SQL that SQL Server and SQLite both accept.

-- The interface's log (BusinessLayer.CLS_BitacoraRenviNorBAL); record 1 keeps the saved configuration
CREATE TABLE BitacoraRenviNor (ID INT NOT NULL PRIMARY KEY, CLAVE_EVENTO NVARCHAR(10), DESCRIPCION NVARCHAR(200), TIPO INT, MENSAJE NTEXT,
  FECHA DATETIME, USUARIO NVARCHAR(20));

-- Agenda's database: the tables and the stored procedures that Agenda.Datos calls.
-- Batches are separated by GO, as sqlcmd and Management Studio expect.

CREATE TABLE Contactos (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    Apellido NVARCHAR(100),
    Nombre NVARCHAR(100),
    Domicilio NVARCHAR(200),
    Empresa NVARCHAR(100),
    Cargo NVARCHAR(100),
    Telefono NVARCHAR(50),
    TelefonoMovil NVARCHAR(50),
    Email NVARCHAR(100)
);
GO
CREATE TABLE Citas (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    IdContacto INT NOT NULL REFERENCES Contactos (Id),
    Tema NVARCHAR(200),
    Fecha DATETIME NOT NULL,
    Estado INT NOT NULL,
    ResultadoReunion NVARCHAR(4000)
);
GO
CREATE PROCEDURE ContactosAdd
    @Apellido NVARCHAR(100), @Nombre NVARCHAR(100), @Domicilio NVARCHAR(200), @Empresa NVARCHAR(100),
    @Cargo NVARCHAR(100), @Telefono NVARCHAR(50), @TelefonoMovil NVARCHAR(50), @Email NVARCHAR(100)
AS
BEGIN
    INSERT INTO Contactos (Apellido, Nombre, Domicilio, Empresa, Cargo, Telefono, TelefonoMovil, Email)
    VALUES (@Apellido, @Nombre, @Domicilio, @Empresa, @Cargo, @Telefono, @TelefonoMovil, @Email);
    SELECT CAST(SCOPE_IDENTITY() AS INT) AS Id;
END
GO
CREATE PROCEDURE ContactosUpdate
    @Id INT, @Apellido NVARCHAR(100), @Nombre NVARCHAR(100), @Domicilio NVARCHAR(200), @Empresa NVARCHAR(100),
    @Cargo NVARCHAR(100), @Telefono NVARCHAR(50), @TelefonoMovil NVARCHAR(50), @Email NVARCHAR(100)
AS
BEGIN
    UPDATE Contactos
    SET Apellido = @Apellido, Nombre = @Nombre, Domicilio = @Domicilio, Empresa = @Empresa, Cargo = @Cargo,
        Telefono = @Telefono, TelefonoMovil = @TelefonoMovil, Email = @Email
    WHERE Id = @Id;
END
GO
-- A contact's appointments go with it.
CREATE PROCEDURE ContactosDelete
    @Id INT
AS
BEGIN
    DELETE FROM Citas WHERE IdContacto = @Id;
    DELETE FROM Contactos WHERE Id = @Id;
END
GO
CREATE PROCEDURE ContactosGetOne
    @Id INT
AS
BEGIN
    SELECT Id, Apellido, Nombre, Domicilio, Empresa, Cargo, Telefono, TelefonoMovil, Email
    FROM Contactos WHERE Id = @Id;
END
GO
CREATE PROCEDURE ContactosGetAll
AS
BEGIN
    SELECT Id, Apellido, Nombre, Domicilio, Empresa, Cargo, Telefono, TelefonoMovil, Email
    FROM Contactos ORDER BY Apellido, Nombre;
END
GO
CREATE PROCEDURE CitasAdd
    @IdContacto INT, @Tema NVARCHAR(200), @Fecha DATETIME, @Estado INT, @ResultadoReunion NVARCHAR(4000)
AS
BEGIN
    INSERT INTO Citas (IdContacto, Tema, Fecha, Estado, ResultadoReunion)
    VALUES (@IdContacto, @Tema, @Fecha, @Estado, @ResultadoReunion);
    SELECT CAST(SCOPE_IDENTITY() AS INT) AS Id;
END
GO
CREATE PROCEDURE CitasUpdate
    @Id INT, @IdContacto INT, @Tema NVARCHAR(200), @Fecha DATETIME, @Estado INT, @ResultadoReunion NVARCHAR(4000)
AS
BEGIN
    UPDATE Citas
    SET IdContacto = @IdContacto, Tema = @Tema, Fecha = @Fecha, Estado = @Estado, ResultadoReunion = @ResultadoReunion
    WHERE Id = @Id;
END
GO
CREATE PROCEDURE CitasDelete
    @Id INT
AS
BEGIN
    DELETE FROM Citas WHERE Id = @Id;
END
GO
CREATE PROCEDURE CitasGetOne
    @Id INT
AS
BEGIN
    SELECT Id, IdContacto, Tema, Fecha, Estado, ResultadoReunion FROM Citas WHERE Id = @Id;
END
GO
CREATE PROCEDURE CitasGetAll
    @IdContacto INT
AS
BEGIN
    SELECT Id, IdContacto, Tema, Fecha, Estado, ResultadoReunion
    FROM Citas WHERE IdContacto = @IdContacto ORDER BY Fecha;
END
GO
-- Both bounds are included.
CREATE PROCEDURE CitasGetAllByFechas
    @IdContacto INT, @FechaDesde DATETIME, @FechaHasta DATETIME
AS
BEGIN
    SELECT Id, IdContacto, Tema, Fecha, Estado, ResultadoReunion
    FROM Citas WHERE IdContacto = @IdContacto AND Fecha BETWEEN @FechaDesde AND @FechaHasta ORDER BY Fecha;
END
GO

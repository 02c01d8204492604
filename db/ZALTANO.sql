-- ZALTANO: the database that the forms call, in T-SQL (batches split by GO).

-- School cycles for the combo boxes: ciclo1 is shown, ciclo2 is the value ("2024-2025 S1"),
-- detalle is shown beside the combo. The placeholder [Elige] is a row of its own.
CREATE TABLE CiclosEscolares (
    ciclo1 varchar(30) NOT NULL,
    ciclo2 varchar(12) NOT NULL PRIMARY KEY,
    detalle varchar(60) NOT NULL
)
GO

CREATE TABLE Alumnos (
    cve_unica char(7) NOT NULL PRIMARY KEY,
    ape_pat varchar(30) NOT NULL,
    ape_mat varchar(30) NULL,
    nombres varchar(30) NOT NULL,
    cve_ent char(3) NOT NULL,
    cve_car char(3) NULL,
    carrera varchar(120) NULL,
    generacion numeric(2,0) NOT NULL,
    plan_estudios numeric(2,0) NULL,
    edo char(1) NULL,
    sem_actual numeric(2,0) NULL,
    regular char(1) NULL,
    tel varchar(10) NULL,
    sexo char(1) NOT NULL,
    fnac date NULL,
    cap_dif char(1) NULL,
    foto varbinary(max) NULL
)
GO

-- Placement-exam enrolments by cycle (2024-2025) and period (S1).
CREATE TABLE InscripcionesZALTANO (
    ciclo char(9) NOT NULL,
    periodo char(2) NOT NULL,
    cve_unica char(7) NOT NULL REFERENCES Alumnos (cve_unica),
    cve_mat char(5) NOT NULL,
    cic_esc char(5) NOT NULL,
    cve_gpo char(3) NOT NULL,
    hora char(8) NOT NULL,
    fecha date NOT NULL,
    modif char(8) NULL,
    PRIMARY KEY (ciclo, periodo, cve_unica, cve_mat)
)
GO

-- Staging table for the update file; its columns in the file's field order, because
-- SqlBulkCopy maps them by position.
CREATE TABLE Actualizar_Datos_ZALTANO (
    cve_unica varchar(7) NULL,
    ape_pat varchar(30) NULL,
    ape_mat varchar(30) NULL,
    nombres varchar(30) NULL,
    edo_sies varchar(2) NULL,
    generacion numeric(2,0) NULL,
    niv_esp char(5) NULL,
    nivel_sig varchar(30) NULL,
    cve_ent char(3) NULL,
    car_zaltano char(3) NULL,
    carreradui varchar(45) NULL
)
GO

CREATE PROCEDURE Regresa_Inscripciones_ZALTANO2 @ciclo char(9), @periodo char(2)
AS
SELECT i.cic_esc, i.periodo AS per_imp, i.cve_gpo, i.cve_mat, a.cve_unica, a.cve_ent, i.hora, i.fecha,
       a.ape_pat, a.ape_mat, a.nombres, a.generacion, a.cve_car, a.plan_estudios AS [plan], a.edo,
       a.sem_actual, a.regular, i.modif, a.carrera
FROM InscripcionesZALTANO i INNER JOIN Alumnos a ON a.cve_unica = i.cve_unica
WHERE i.ciclo = @ciclo AND i.periodo = @periodo
ORDER BY a.ape_pat, a.ape_mat, a.nombres, i.cve_mat
GO

CREATE PROCEDURE Regresa_AlumnosZALTANOParaExamenUbicacion @ciclo char(9), @periodo char(2), @facultad char(3)
AS
SELECT a.cve_unica, a.ape_pat, a.ape_mat, a.nombres, a.cve_car, a.carrera, a.cve_ent, a.tel, a.sexo,
       a.fnac, a.cap_dif
FROM Alumnos a
WHERE a.cve_ent = @facultad
  AND a.cve_unica IN (SELECT i.cve_unica FROM InscripcionesZALTANO i WHERE i.ciclo = @ciclo AND i.periodo = @periodo)
ORDER BY a.ape_pat, a.ape_mat, a.nombres
GO

CREATE PROCEDURE Elimina_Actualizar_Datos_ZALTANO
AS
DELETE FROM Actualizar_Datos_ZALTANO;
SELECT 1 AS resultado;
GO

-- The staged rows with the students' own faculty data.
CREATE PROCEDURE Regresa_Actualizar_Datos_ZALTANO
AS
SELECT d.cve_unica, d.ape_pat, d.ape_mat, d.nombres, d.edo_sies, d.generacion, d.niv_esp, d.nivel_sig,
       d.cve_ent, d.car_zaltano, d.carreradui, a.cve_car AS car_fac, a.carrera AS carrerafac,
       a.edo AS edo_fac, a.sem_actual AS sem_act, a.generacion AS gen_fac
FROM Actualizar_Datos_ZALTANO d INNER JOIN Alumnos a ON a.cve_unica = d.cve_unica
ORDER BY d.ape_pat, d.ape_mat, d.nombres
GO

CREATE PROCEDURE Regresa_Foto_Alumno @cve_unica varchar(7)
AS
SELECT foto FROM Alumnos WHERE cve_unica = @cve_unica
GO

-- Base de la facultad, en su forma más simple, para CalcularAlumnosDatosFacultad.
-- Las funciones llevan el nombre y los parámetros con que los repositorios las llaman; los filtros
-- valen NULL por omisión y NULL coincide con todo.

CREATE TABLE Facultad (ingles_en_promedio boolean NOT NULL);

CREATE TABLE Alumnos (
    clave_unica bigint PRIMARY KEY,
    nombre text NOT NULL,
    registro_portal boolean NOT NULL DEFAULT false,
    tipo_ingreso integer NOT NULL DEFAULT 0,
    ciclo_ultima_inscripcion text,
    periodo_ultima_inscripcion text
);

CREATE TABLE Carreras (clave_carrera text PRIMARY KEY, nombre text NOT NULL);

CREATE TABLE PlanesEstudios (
    clave_carrera text,
    clave_plan_estudios smallint,
    clave_grado text NOT NULL DEFAULT 'L',
    tipo_periodo integer NOT NULL DEFAULT 1,
    PRIMARY KEY (clave_carrera, clave_plan_estudios)
);

CREATE TABLE AlumnosCarreras (
    clave_unica bigint REFERENCES Alumnos,
    clave_carrera text,
    clave_plan_estudios smallint,
    clave_area_especializacion smallint NOT NULL DEFAULT 0,
    generacion smallint NOT NULL,
    PRIMARY KEY (clave_unica, clave_carrera, clave_plan_estudios),
    FOREIGN KEY (clave_carrera, clave_plan_estudios) REFERENCES PlanesEstudios
);

CREATE TABLE MateriasPlan (
    clave_carrera text,
    clave_plan_estudios smallint,
    clave_area_especializacion smallint NOT NULL DEFAULT 0,
    clave_materia integer,
    nombre text NOT NULL,
    clave_area smallint NOT NULL,
    clave_departamento smallint NOT NULL,
    clave_tipo smallint NOT NULL,
    nivel smallint NOT NULL,
    horas_por_semana smallint NOT NULL DEFAULT 0,
    creditos smallint NOT NULL,
    materia_comun boolean NOT NULL DEFAULT false,
    acepta_literales boolean NOT NULL DEFAULT false,
    es_obligatoria boolean NOT NULL,
    PRIMARY KEY (clave_carrera, clave_plan_estudios, clave_area_especializacion, clave_materia),
    FOREIGN KEY (clave_carrera, clave_plan_estudios) REFERENCES PlanesEstudios
);

CREATE TABLE Kardex (
    clave_unica bigint,
    cve_carrera text,
    cve_plan_estudios smallint,
    clave_materia integer NOT NULL,
    clave_ciclo_escolar text NOT NULL,
    periodo text NOT NULL,
    rpe_profesor integer NOT NULL DEFAULT 0,
    clave_tipo_examen smallint NOT NULL,
    calificacion text NOT NULL,
    fecha_acta timestamp NOT NULL DEFAULT current_date,
    estado_materia text NOT NULL,
    numero_oportunidad smallint NOT NULL,
    clave_grupo text NOT NULL DEFAULT '',
    numero_acta text,
    tipo_registro_kardex smallint NOT NULL,
    tipo_calificacion smallint NOT NULL,
    ultima_calificacion boolean NOT NULL,
    FOREIGN KEY (clave_unica, cve_carrera, cve_plan_estudios) REFERENCES AlumnosCarreras
);

CREATE TABLE Inscripciones (
    clave_unica bigint,
    cve_carrera text,
    cve_plan_estudios smallint,
    clave_materia integer NOT NULL,
    clave_materia_revalidacion_normal integer NOT NULL,
    clave_grupo text NOT NULL DEFAULT '',
    clave_ciclo_escolar text NOT NULL,
    periodo text NOT NULL,
    num_oportunidad smallint NOT NULL DEFAULT 1,
    FOREIGN KEY (clave_unica, cve_carrera, cve_plan_estudios) REFERENCES AlumnosCarreras
);

-- Columnas en el orden de los parámetros de Inserta_AlumnosDatosFacultad9; orden la llena
-- sp_ActualizaOrdenxGeneracion.
CREATE TABLE AlumnosDatosFacultad (
    clave bigint, semestre_a smallint, prom_i numeric(5,2), prom numeric(5,2), prom_cert numeric(5,2),
    mat_cur integer, mat_a integer, mat_p_reprobadas integer, mat_p integer,
    cred_cur integer, cred_a integer, cred_op_p integer, cred_op_c integer,
    exam_o integer, exam_e integer, exam_t integer, exam_r integer, cond text,
    mat_cur_ob integer, mat_apr_ob integer, ord_oblig integer, extra_oblig integer, tit_oblig integer, reg_oblig integer,
    semestre_g smallint, semestre_mas_bajo smallint, carrera text, plan smallint,
    cve_ultima_ing integer, cve_ing_cur integer, generacion smallint,
    orden integer,
    PRIMARY KEY (clave, carrera, plan)
);

CREATE TABLE PromediosXPeriodo (
    clave bigint, prom numeric(5,2), ciclo text, periodo text, plan smallint, carrera text, generacion smallint, nivel smallint,
    PRIMARY KEY (clave, ciclo, periodo)
);

CREATE TABLE PromedioCicloEscolar (
    clave bigint, prom numeric(5,2), mat_cur integer, mat_a integer, materias_p_reprobadas integer,
    cred_cur integer, cred_a integer, cred_op_p integer, cred_op_c integer,
    exam_o integer, exam_e integer, exam_t integer, exam_r integer,
    ciclo text, plan smallint, carrera text, generacion smallint, nivel smallint,
    PRIMARY KEY (clave, ciclo)
);

CREATE TABLE MateriasPendientes (
    clave_unica bigint, clave_carrera text, clave_plan_estudios smallint, generacion smallint,
    clave_materia integer, FechaVerificacion timestamp, EstadoMateria text
);

-- Alumnos de la facultad con su carrera, plan y generación.
CREATE VIEW AlumnosCalculo AS
SELECT a.*, ac.clave_carrera, ac.clave_plan_estudios, ac.clave_area_especializacion, ac.generacion,
       p.clave_grado, p.tipo_periodo, c.nombre AS nombre_carrera
FROM Alumnos a
JOIN AlumnosCarreras ac USING (clave_unica)
JOIN PlanesEstudios p USING (clave_carrera, clave_plan_estudios)
LEFT JOIN Carreras c USING (clave_carrera);

CREATE VIEW KardexCalculo AS
SELECT k.*, ac.generacion
FROM Kardex k
JOIN AlumnosCarreras ac ON ac.clave_unica = k.clave_unica AND ac.clave_carrera = k.cve_carrera AND ac.clave_plan_estudios = k.cve_plan_estudios;

CREATE VIEW InscripcionesCalculo AS
SELECT i.*, ac.generacion
FROM Inscripciones i
JOIN AlumnosCarreras ac ON ac.clave_unica = i.clave_unica AND ac.clave_carrera = i.cve_carrera AND ac.clave_plan_estudios = i.cve_plan_estudios;

CREATE FUNCTION sp_InfoAlumnosCalculaDatos(ciclo text, periodo text, clave_unica bigint DEFAULT NULL, carrera text DEFAULT NULL,
    plan smallint DEFAULT NULL, generacion smallint DEFAULT NULL, area_especializacion smallint DEFAULT NULL)
RETURNS SETOF AlumnosCalculo LANGUAGE sql STABLE AS $$
    SELECT * FROM AlumnosCalculo a
    WHERE ($3 IS NULL OR a.clave_unica = $3) AND ($4 IS NULL OR a.clave_carrera = $4) AND ($5 IS NULL OR a.clave_plan_estudios = $5)
      AND ($6 IS NULL OR a.generacion = $6) AND ($7 IS NULL OR a.clave_area_especializacion = $7)
    ORDER BY a.clave_unica
$$;

-- Materias de los planes (carrera, plan y área) de los alumnos que coinciden.
CREATE FUNCTION sp_InfoPlanEstudiosCalculaDatos(ciclo text, periodo text, clave_unica bigint DEFAULT NULL, carrera text DEFAULT NULL,
    plan smallint DEFAULT NULL, generacion smallint DEFAULT NULL, area_especializacion smallint DEFAULT NULL)
RETURNS SETOF MateriasPlan LANGUAGE sql STABLE AS $$
    SELECT * FROM MateriasPlan m
    WHERE EXISTS (SELECT 1 FROM sp_InfoAlumnosCalculaDatos($1, $2, $3, $4, $5, $6, $7) a
                  WHERE a.clave_carrera = m.clave_carrera AND a.clave_plan_estudios = m.clave_plan_estudios
                    AND a.clave_area_especializacion = m.clave_area_especializacion)
$$;

-- Kardex de los alumnos que coinciden, hasta el ciclo y periodo dados, inclusive.
CREATE FUNCTION sp_InfoKardexCalculaDatos(ciclo text, periodo text, clave_unica bigint DEFAULT NULL, carrera text DEFAULT NULL,
    plan smallint DEFAULT NULL, generacion smallint DEFAULT NULL, area_especializacion smallint DEFAULT NULL)
RETURNS SETOF KardexCalculo LANGUAGE sql STABLE AS $$
    SELECT k.* FROM KardexCalculo k
    JOIN sp_InfoAlumnosCalculaDatos($1, $2, $3, $4, $5, $6, $7) a
      ON a.clave_unica = k.clave_unica AND a.clave_carrera = k.cve_carrera AND a.clave_plan_estudios = k.cve_plan_estudios
    WHERE (k.clave_ciclo_escolar, k.periodo) <= ($1, $2)
$$;

CREATE FUNCTION sp_InfoInscripcionesCalculaDatos(ciclo text, periodo text, clave_unica bigint DEFAULT NULL, carrera text DEFAULT NULL,
    plan smallint DEFAULT NULL, generacion smallint DEFAULT NULL, area_especializacion smallint DEFAULT NULL)
RETURNS SETOF InscripcionesCalculo LANGUAGE sql STABLE AS $$
    SELECT i.* FROM InscripcionesCalculo i
    JOIN sp_InfoAlumnosCalculaDatos($1, $2, $3, $4, $5, $6, $7) a
      ON a.clave_unica = i.clave_unica AND a.clave_carrera = i.cve_carrera AND a.clave_plan_estudios = i.cve_plan_estudios
    WHERE (i.clave_ciclo_escolar, i.periodo) <= ($1, $2)
$$;

-- Las tres inserciones reemplazan la fila de la misma llave y devuelven 1.
CREATE FUNCTION Inserta_AlumnosDatosFacultad9(clave bigint, semestre_a smallint, prom_i numeric, prom numeric, prom_cert numeric,
    mat_cur integer, mat_a integer, mat_p_reprobadas integer, mat_p integer,
    cred_cur integer, cred_a integer, cred_op_p integer, cred_op_c integer,
    exam_o integer, exam_e integer, exam_t integer, exam_r integer, cond text,
    mat_cur_ob integer, mat_apr_ob integer, ord_oblig integer, extra_oblig integer, tit_oblig integer, reg_oblig integer,
    semestre_g smallint, semestre_mas_bajo smallint, carrera text, plan smallint,
    cve_ultima_ing integer, cve_ing_cur integer, generacion smallint)
RETURNS integer LANGUAGE sql AS $$
    DELETE FROM AlumnosDatosFacultad d WHERE d.clave = $1 AND d.carrera = $27 AND d.plan = $28;
    INSERT INTO AlumnosDatosFacultad VALUES ($1, $2, $3, $4, $5, $6, $7, $8, $9, $10, $11, $12, $13, $14, $15, $16,
        $17, $18, $19, $20, $21, $22, $23, $24, $25, $26, $27, $28, $29, $30, $31);
    SELECT 1;
$$;

CREATE FUNCTION Inserta_AlumnosPromedioxSemestre3(clave bigint, prom numeric, ciclo text, periodo text, plan smallint,
    carrera text, generacion smallint, nivel smallint)
RETURNS integer LANGUAGE sql AS $$
    DELETE FROM PromediosXPeriodo p WHERE p.clave = $1 AND p.ciclo = $3 AND p.periodo = $4;
    INSERT INTO PromediosXPeriodo VALUES ($1, $2, $3, $4, $5, $6, $7, $8);
    SELECT 1;
$$;

CREATE FUNCTION Inserta_AlumnosPromedioxCicloEscolar4(clave bigint, prom numeric, mat_cur integer, mat_a integer,
    materias_p_reprobadas integer, cred_cur integer, cred_a integer, cred_op_p integer, cred_op_c integer,
    exam_o integer, exam_e integer, exam_t integer, exam_r integer,
    ciclo text, plan smallint, carrera text, generacion smallint, nivel smallint)
RETURNS integer LANGUAGE sql AS $$
    DELETE FROM PromedioCicloEscolar p WHERE p.clave = $1 AND p.ciclo = $14;
    INSERT INTO PromedioCicloEscolar VALUES ($1, $2, $3, $4, $5, $6, $7, $8, $9, $10, $11, $12, $13, $14, $15, $16, $17, $18);
    SELECT 1;
$$;

-- Reemplaza las materias pendientes de cada alumno que viene en datos (arreglo json de filas).
CREATE FUNCTION sp_ActualizaMateriasPendientes(datos json)
RETURNS void LANGUAGE sql AS $$
    DELETE FROM MateriasPendientes p WHERE p.clave_unica IN (SELECT (e ->> 'clave_unica')::bigint FROM json_array_elements($1) e);
    INSERT INTO MateriasPendientes
    SELECT * FROM json_to_recordset($1) AS x(clave_unica bigint, clave_carrera text, clave_plan_estudios smallint, generacion smallint,
        clave_materia integer, "FechaVerificacion" timestamp, "EstadoMateria" text);
$$;

-- Numera por promedio (1 = el mejor) a los alumnos de la carrera en cada generación, o sólo en la dada.
CREATE FUNCTION sp_ActualizaOrdenxGeneracion(carrera text, generacion smallint DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    UPDATE AlumnosDatosFacultad d SET orden = o.orden
    FROM (SELECT clave, plan, row_number() OVER (PARTITION BY generacion ORDER BY prom DESC, clave) AS orden
          FROM AlumnosDatosFacultad WHERE carrera = $1 AND ($2 IS NULL OR generacion = $2)) o
    WHERE d.carrera = $1 AND d.clave = o.clave AND d.plan = o.plan;
$$;

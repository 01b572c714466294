-- Schema and example rows of the site (SQLite in place of SQL Server). Each table is read through view_<table>.
CREATE TABLE seg_usuario (id INTEGER PRIMARY KEY, usuario TEXT NOT NULL, id_rol INT NOT NULL, eid TEXT NOT NULL DEFAULT '01', esCliente BOOLEAN NOT NULL DEFAULT 0, id_tercero INT, active BOOLEAN NOT NULL DEFAULT 1);
INSERT INTO seg_usuario (id, usuario, id_rol, esCliente, id_tercero) VALUES (1, 'admin', 1, 0, NULL), (2, 'operador', 2, 0, NULL), (3, 'cliente', 3, 1, 1);
CREATE TABLE seg_rol (id INTEGER PRIMARY KEY, rol TEXT NOT NULL, id_perfil INT NOT NULL);
INSERT INTO seg_rol VALUES (1, 'Administrador', 1), (2, 'Operador', 2), (3, 'Cliente', 2);
CREATE TABLE seg_permiso (id INTEGER PRIMARY KEY, id_rol INT NOT NULL, tabla TEXT NOT NULL, accion TEXT NOT NULL);
INSERT INTO seg_permiso (id_rol, tabla, accion) VALUES (1, 'equ_equipoAtributo', 'editar'), (1, 'doc_documento_ot', 'editarinfoadicional'), (1, 'gen_zona', 'editar'), (1, 'equ_equipo', 'editar'), (2, 'equ_equipo', 'ver'), (2, 'gen_zona', 'editar');
CREATE TABLE seg_perfilPermiso (id INTEGER PRIMARY KEY, id_perfil INT NOT NULL, tabla TEXT NOT NULL, accion TEXT NOT NULL);
INSERT INTO seg_perfilPermiso (id_perfil, tabla, accion) VALUES (1, 'doc_documento.ot', 'verValores');
CREATE TABLE seg_permisoFuncionalidad (id INTEGER PRIMARY KEY, id_rol INT NOT NULL, id_funcionalidad INT NOT NULL);
INSERT INTO seg_permisoFuncionalidad (id_rol, id_funcionalidad) VALUES (2, 10), (2, 13), (2, 19), (2, 30);
CREATE TABLE gen_config (id INTEGER PRIMARY KEY, config TEXT NOT NULL, modulo TEXT NOT NULL, valor TEXT NOT NULL DEFAULT '', eid TEXT NOT NULL DEFAULT '01', active BOOLEAN NOT NULL DEFAULT 1);
INSERT INTO gen_config (config, modulo, valor) VALUES ('expresionURL', 'general', ''), ('archivosEnBD', 'general', '1'), ('ocultarBotones', 'general', '0'), ('CARACTER_SEPARADOR_BUSQUEDA_MULTIPLE', 'otros', ';'), ('tipoTiempoPredefinido', 'documentos', 'horas'), ('tiempoMinutosEsGeneradoEnSLA', 'documentos', '0');
CREATE TABLE gen_preferencia (id INTEGER PRIMARY KEY, id_usuario INT NOT NULL, preferencia TEXT NOT NULL, valor TEXT NOT NULL);
INSERT INTO gen_preferencia (id_usuario, preferencia, valor) VALUES (2, 'DespliegueCRUDPestana', 'True');

CREATE TABLE cat_seccionAtributo (id INTEGER PRIMARY KEY, seccionAtributo TEXT NOT NULL, orden INT NOT NULL);
INSERT INTO cat_seccionAtributo VALUES (1, 'Datos generales', 1), (2, 'Medidas y notas', 2), (3, 'Datos de la orden', 3);
CREATE TABLE cat_atributo (id INTEGER PRIMARY KEY, atributo TEXT NOT NULL, id_seccionAtributo INT NOT NULL, id_tipoAtributo INT NOT NULL, obligatorio BOOLEAN NOT NULL DEFAULT 0, valorDefecto TEXT, unidad TEXT NOT NULL DEFAULT '', uso INT NOT NULL, id_subtipoDocumento INT, orden INT NOT NULL, active BOOLEAN NOT NULL DEFAULT 1, eid TEXT NOT NULL DEFAULT '01');
INSERT INTO cat_atributo (id, atributo, id_seccionAtributo, id_tipoAtributo, obligatorio, valorDefecto, unidad, uso, id_subtipoDocumento, orden) VALUES
 (1, 'Fecha de compra', 1, 1, 1, '15/01/2024', '', 1, NULL, 1), (2, 'Color', 1, 2, 0, '2', '', 1, NULL, 2), (3, 'Accesorios', 1, 5, 0, '4||6', '', 1, NULL, 3),
 (4, 'Potencia', 2, 3, 1, '10', 'kW', 1, NULL, 1), (5, 'Manual', 2, 4, 0, 'www.fabricante.com', '', 1, NULL, 2), (6, 'Observaciones', 2, 6, 0, 'Sin novedad', '', 1, NULL, 3),
 (7, 'Consecutivo interno', 2, 7, 0, 'EQ-001', '', 1, NULL, 4), (8, 'Montaje', 2, 8, 0, NULL, '', 1, NULL, 5), (9, 'Lote', 2, 9, 0, NULL, '', 1, NULL, 6),
 (10, 'Fecha de visita', 3, 1, 0, NULL, '', 2, 1, 1), (11, 'Prioridad del cliente', 3, 2, 1, NULL, '', 2, 1, 2), (12, 'Trabajos', 3, 5, 0, NULL, '', 2, 1, 3),
 (13, 'Horas', 3, 3, 0, NULL, 'h', 2, 1, 4), (14, 'Enlace', 3, 4, 0, NULL, '', 2, 1, 5), (15, 'Notas', 3, 6, 0, NULL, '', 2, 1, 6);
CREATE TABLE equ_opcionAtributo (id INTEGER PRIMARY KEY, opcionAtributo TEXT NOT NULL, id_atributo INT NOT NULL, orden INT NOT NULL, active BOOLEAN NOT NULL DEFAULT 1, eid TEXT NOT NULL DEFAULT '01');
INSERT INTO equ_opcionAtributo (id, opcionAtributo, id_atributo, orden) VALUES (1, 'Rojo', 2, 1), (2, 'Azul', 2, 2), (3, 'Verde', 2, 3), (4, 'Manual', 3, 1), (5, 'Cable', 3, 2), (6, 'Estuche', 3, 3),
 (7, 'Piso', 8, 1), (8, 'Pared', 8, 2), (9, 'Lote A', 9, 1), (10, 'Lote B', 9, 2), (11, 'Alta', 11, 1), (12, 'Baja', 11, 2), (13, 'Limpieza', 12, 1), (14, 'Ajuste', 12, 2);
CREATE TABLE equ_equipo (id INTEGER PRIMARY KEY, equipo TEXT NOT NULL, codigo TEXT NOT NULL, serie TEXT NOT NULL, active BOOLEAN NOT NULL DEFAULT 1, eid TEXT NOT NULL DEFAULT '01');
INSERT INTO equ_equipo (id, equipo, codigo, serie) VALUES (1, 'Bomba de agua', 'EQ-001', 'S-1001'), (2, 'Compresor', 'EQ-002', 'S-1002'), (3, 'Caldera', 'EQ-003', 'S-1003'),
 (4, 'Generador', 'EQ-004', 'S-1004'), (5, 'Montacargas', 'EQ-005', 'S-1005'), (6, 'Torno', 'EQ-006', 'S-1006'), (7, 'Fresadora', 'EQ-007', 'S-1007'), (8, 'Taladro de banco', 'EQ-008', 'S-1008'),
 (9, 'Soldador', 'EQ-009', 'S-1009'), (10, 'Chiller', 'EQ-010', 'S-1010'), (11, 'Ventilador industrial', 'EQ-011', 'S-1011'), (12, 'Banda transportadora', 'EQ-012', 'S-1012');
INSERT INTO equ_equipo (id, equipo, codigo, serie, active) VALUES (13, 'Prensa', 'EQ-013', 'S-1013', 0);
CREATE TABLE equ_equipoAtributo (id INTEGER PRIMARY KEY, id_equipo INT NOT NULL, id_atributo INT NOT NULL, id_opcionAtributo INT NOT NULL DEFAULT 0, equipoAtributo TEXT NOT NULL DEFAULT '', active BOOLEAN NOT NULL DEFAULT 1, eid TEXT NOT NULL DEFAULT '01');
INSERT INTO equ_equipoAtributo (id_equipo, id_atributo, id_opcionAtributo, equipoAtributo) VALUES (1, 1, 0, '10/02/2023'), (1, 2, 1, ''), (1, 3, 4, 'En bodega'), (1, 3, 5, 'En bodega'),
 (1, 4, 0, '25'), (1, 5, 0, 'www.ejemplo.com/manual'), (1, 6, 0, 'Equipo nuevo');
CREATE TABLE equ_trazabilidad (id INTEGER PRIMARY KEY, id_documento INT NOT NULL, id_equipo INT NOT NULL, id_sucursal INT, fecha DATETIME, usuario INT, active BOOLEAN NOT NULL DEFAULT 1, eid TEXT NOT NULL DEFAULT '01');

CREATE TABLE doc_tipoDocumento (id INTEGER PRIMARY KEY, tipoDocumento TEXT NOT NULL);
INSERT INTO doc_tipoDocumento VALUES (1, 'Orden de trabajo'), (2, 'Factura'), (3, 'Cotización');
CREATE TABLE doc_subtipoDocumento (id INTEGER PRIMARY KEY, subtipoDocumento TEXT NOT NULL, subtipoDocumento_codigo TEXT NOT NULL, prefijo TEXT NOT NULL, id_tipoDocumento INT NOT NULL, active BOOLEAN NOT NULL DEFAULT 1, eid TEXT NOT NULL DEFAULT '01');
INSERT INTO doc_subtipoDocumento (id, subtipoDocumento, subtipoDocumento_codigo, prefijo, id_tipoDocumento) VALUES (1, 'OT correctiva', 'OT', 'OTC', 1), (2, 'OT preventiva', 'OTP', 'OTP', 1), (3, 'Factura de venta', 'FAC', 'FAC', 2), (4, 'Cotización de servicio', 'COT', 'COT', 3);
CREATE TABLE doc_estadoTipoDocumento (id INTEGER PRIMARY KEY, estadoTipoDocumento TEXT NOT NULL, id_tipoDocumento INT NOT NULL, editaDocumento BOOLEAN NOT NULL, orden INT NOT NULL, active BOOLEAN NOT NULL DEFAULT 1);
INSERT INTO doc_estadoTipoDocumento VALUES (1, 'Abierta', 1, 1, 1, 1), (2, 'Cerrada', 1, 0, 2, 1), (3, 'Emitida', 2, 1, 1, 1);
CREATE TABLE doc_documento (id INTEGER PRIMARY KEY, documento TEXT NOT NULL DEFAULT '', prefijo TEXT NOT NULL DEFAULT '', documento_numero INT NOT NULL DEFAULT 0, id_subtipoDocumento INT NOT NULL, id_estadoTipoDocumento INT NOT NULL, fecha_fh DATETIME, fechaCierre_ff DATETIME, id_equipo INT, id_sucursal INT, active BOOLEAN NOT NULL DEFAULT 1, eid TEXT NOT NULL DEFAULT '01');
INSERT INTO doc_documento (id, documento, prefijo, documento_numero, id_subtipoDocumento, id_estadoTipoDocumento, fecha_fh, id_equipo, id_sucursal) VALUES
 (1, 'Revisión de la bomba', 'OTC', 1, 1, 1, '2026-11-02 08:00:00', 1, 1), (2, 'Cambio de sello', 'OTC', 2, 1, 2, '2026-10-15 09:30:00', 1, 1), (3, 'Mantenimiento mensual', 'OTP', 1, 2, 1, '2026-11-20 07:00:00', 2, 3);
CREATE TABLE doc_documentoAtributo (id INTEGER PRIMARY KEY, id_documento INT NOT NULL, id_atributo INT NOT NULL, id_opcionAtributo INT NOT NULL DEFAULT 0, documentoAtributo TEXT NOT NULL DEFAULT '', active BOOLEAN NOT NULL DEFAULT 1, eid TEXT NOT NULL DEFAULT '01');
INSERT INTO doc_documentoAtributo (id_documento, id_atributo, id_opcionAtributo, documentoAtributo) VALUES (1, 11, 11, 'Urgente'), (1, 13, 0, '3'), (2, 13, 0, '5');
CREATE TABLE doc_prioridadDocumento (id INTEGER PRIMARY KEY, prioridadDocumento TEXT NOT NULL, tiempoRespuesta INT NOT NULL, active BOOLEAN NOT NULL DEFAULT 1, eid TEXT NOT NULL DEFAULT '01');
INSERT INTO doc_prioridadDocumento (id, prioridadDocumento, tiempoRespuesta) VALUES (1, 'Alta', 4), (2, 'Media', 24), (3, 'Baja', 72);
CREATE TABLE doc_flujoDocumento (id INTEGER PRIMARY KEY, flujoDocumento_codigo TEXT NOT NULL, id_subtipoDocumento_origen INT NOT NULL, id_estadotipoDocumento_origen INT NOT NULL, id_subtipoDocumento_destino INT NOT NULL, active BOOLEAN NOT NULL DEFAULT 1, eid TEXT NOT NULL DEFAULT '01');
INSERT INTO doc_flujoDocumento (flujoDocumento_codigo, id_subtipoDocumento_origen, id_estadotipoDocumento_origen, id_subtipoDocumento_destino) VALUES ('genFac', 1, 1, 3), ('genFac', 1, 1, 4), ('genFac', 1, 2, 3);

CREATE TABLE gen_zona (id INTEGER PRIMARY KEY, zona TEXT NOT NULL, id_zona INT NOT NULL DEFAULT 0, nivel INT NOT NULL, active BOOLEAN NOT NULL DEFAULT 1, eid TEXT NOT NULL DEFAULT '01');
INSERT INTO gen_zona (id, zona, id_zona, nivel) VALUES (1, 'Colombia', 0, 1), (2, 'Antioquia', 1, 2), (3, 'Medellín', 2, 3), (4, 'Envigado', 2, 3), (5, 'Cundinamarca', 1, 2), (6, 'Bogotá', 5, 3);
INSERT INTO gen_zona (id, zona, id_zona, nivel, active) VALUES (7, 'Zona retirada', 1, 2, 0);
CREATE TABLE gen_ubicacion (id INTEGER PRIMARY KEY, ubicacion TEXT NOT NULL, codigo TEXT NOT NULL, id_ubicacion INT NOT NULL DEFAULT 0, active BOOLEAN NOT NULL DEFAULT 1, eid TEXT NOT NULL DEFAULT '01');
INSERT INTO gen_ubicacion (id, ubicacion, codigo, id_ubicacion) VALUES (1, 'Planta principal', 'U-01', 0), (2, 'Edificio A', 'U-02', 1), (3, 'Edificio B', 'U-03', 1), (4, 'Piso 1 A', 'U-04', 2),
 (5, 'Piso 2 A', 'U-05', 2), (6, 'Piso 1 B', 'U-06', 3), (7, 'Sala de máquinas', 'U-07', 4), (8, 'Cuarto eléctrico', 'U-08', 4), (9, 'Bodega norte', 'U-09', 0), (10, 'Estante 1', 'U-10', 9),
 (11, 'Estante 2', 'U-11', 9), (12, 'Laboratorio', 'U-12', 5);
CREATE TABLE gen_familia (id INTEGER PRIMARY KEY, familia TEXT NOT NULL, familia_codigo TEXT NOT NULL, id_familia INT NOT NULL DEFAULT 0, active BOOLEAN NOT NULL DEFAULT 1, eid TEXT NOT NULL DEFAULT '01');
INSERT INTO gen_familia (id, familia, familia_codigo, id_familia) VALUES (1, 'Bombas', 'BOM', 0), (2, 'Bombas centrífugas', 'BCE', 1), (3, 'Motores', 'MOT', 0);
CREATE TABLE [cat_catalogo.equipo] (id INTEGER PRIMARY KEY, [catalogo.equipo] TEXT NOT NULL, id_familia INT NOT NULL, active BOOLEAN NOT NULL DEFAULT 1, eid TEXT NOT NULL DEFAULT '01');
INSERT INTO [cat_catalogo.equipo] (id, [catalogo.equipo], id_familia) VALUES (1, 'Bomba centrífuga 2 HP', 2), (2, 'Bomba centrífuga 5 HP', 2), (3, 'Motor trifásico 10 HP', 3);
CREATE TABLE [cat_catalogo.repuesto] (id INTEGER PRIMARY KEY, [catalogo.repuesto] TEXT NOT NULL, codigo TEXT NOT NULL, precioVenta REAL, existencia INT, notas TEXT NOT NULL DEFAULT '', active BOOLEAN NOT NULL DEFAULT 1, eid TEXT NOT NULL DEFAULT '01');
INSERT INTO [cat_catalogo.repuesto] (id, [catalogo.repuesto], codigo, precioVenta, existencia) VALUES (1, 'Sello mecánico', 'R-001', 120000, 5), (2, 'Rodamiento 6204', 'R-002', 35000, 0),
 (3, 'Empaque de tapa', 'R-003', 8000, NULL), (4, 'Impulsor de bronce', 'R-004', 450000, 2), (5, 'Correa en V', 'R-005', 22000, 10), (6, 'Filtro de aire', 'R-006', 40000, 0),
 (7, 'Fusible 10 A', 'R-007', 2500, 50), (8, 'Contactor', 'R-008', 180000, NULL), (9, 'Manguera 1/2', 'R-009', 15000, 7), (10, 'Válvula de bola', 'R-010', 60000, 3),
 (11, 'Termostato', 'R-011', 95000, 1), (12, 'Aceite hidráulico', 'R-012', 70000, 0);
CREATE TABLE ter_sucursal (id INTEGER PRIMARY KEY, sucursal TEXT NOT NULL, codigo TEXT NOT NULL, id_tercero INT NOT NULL, active BOOLEAN NOT NULL DEFAULT 1, eid TEXT NOT NULL DEFAULT '01');
INSERT INTO ter_sucursal (id, sucursal, codigo, id_tercero) VALUES (1, 'Sede norte', 'SN', 1), (2, 'Sede sur', 'SS', 1), (3, 'Planta central', 'PC', 2), (4, 'Bodega oriente', 'BO', 2);

CREATE TABLE gui_funcionalidad (id INTEGER PRIMARY KEY, funcionalidad TEXT NOT NULL, funcionalidad_codigo TEXT NOT NULL DEFAULT '', id_tipofuncionalidad INT NOT NULL, id_funcionalidad INT NOT NULL DEFAULT 0, nombreControl TEXT NOT NULL DEFAULT '', nombreComando TEXT NOT NULL DEFAULT '', urlImagen TEXT NOT NULL DEFAULT '', url TEXT NOT NULL DEFAULT '', targetUrl TEXT NOT NULL DEFAULT '', urlformulario TEXT NOT NULL DEFAULT '', orden INT NOT NULL DEFAULT 0, active BOOLEAN NOT NULL DEFAULT 1);
INSERT INTO gui_funcionalidad (id, funcionalidad, funcionalidad_codigo, id_tipofuncionalidad, id_funcionalidad, nombreControl, nombreComando, urlImagen, url, targetUrl, urlformulario, orden) VALUES
 (1, 'Barra de la orden de trabajo', '', 1, 0, 'doc_documento_ot', '', '', '', '', '', 0),
 (10, 'Guardar', '', 2, 1, 'formulario', 'guardar', 'guardar.png', '', '', '', 1),
 (11, 'Anular', '', 2, 1, 'formulario', 'anular', 'anular.png', '', '', '', 2),
 (12, 'sep1', '', 3, 1, '', '', '', '', '', '', 3),
 (13, 'Atributos', '', 2, 1, '', 'atributosDocumento', 'atributos.png', '../../forms/doc/doc_documento_ot.aspx', '', '', 4),
 (14, 'Ayuda', '', 2, 1, 'externo', 'ayuda', 'ayuda.png', 'https://ayuda.samm.example/manual', '_blank', '', 5),
 (15, 'Equipo', '', 2, 1, '', 'equipo', 'equipo.png', '/forms/equ/equipo_atributos.aspx', '', '', 6),
 (16, 'Generar documento', '', 2, 1, '', 'genFac', 'generar.png', '/forms/doc/doc_documento_ot.aspx', '', '', 7),
 (17, 'Generar cotización', '', 2, 1, '', 'genCot', 'generar.png', '/forms/doc/doc_documento_ot.aspx', '', '', 8),
 (18, 'sep2', '', 3, 1, '', '', '', '', '', '', 9),
 (19, 'Archivos', '', 2, 1, '', 'archivos', 'archivos.png', '/forms/gen/archivos.aspx', '', 'gen_archivo', 10),
 (20, 'Fotos', '', 2, 1, '', 'archivosFotos', 'fotos.png', '/forms/gen/archivos.aspx?tiar=2', '', 'gen_archivo', 11),
 (21, 'Firmar', 'RDL_OT', 2, 1, 'formulario', 'firmar', 'firmar.png', '', '', '', 12),
 (22, 'Descargar PDF', '', 2, 1, 'formulario', 'descargar_pdf', 'pdf.png', '', '', '', 13),
 (2, 'Barra de atributos del equipo', '', 1, 0, 'equipo_atributos', '', '', '', '', '', 0),
 (30, 'Guardar', '', 2, 2, 'formulario', 'guardar', 'guardar.png', '', '', '', 1),
 (31, 'sep1', '', 3, 2, '', '', '', '', '', '', 2),
 (32, 'Nueva orden', '', 2, 2, '', 'nuevaOT', 'nuevo.png', '/forms/doc/doc_documento_ot.aspx', '', '', 3);
CREATE TABLE rep_reporte (id INTEGER PRIMARY KEY, reporte TEXT NOT NULL, codigo TEXT NOT NULL, active BOOLEAN NOT NULL DEFAULT 1, eid TEXT NOT NULL DEFAULT '01');
INSERT INTO rep_reporte (id, reporte, codigo) VALUES (7, 'Orden de trabajo firmada', 'RDL_OT');
CREATE TABLE rep_reporte_categoria (id INTEGER PRIMARY KEY, reporte_categoria TEXT NOT NULL, active BOOLEAN NOT NULL DEFAULT 1, eid TEXT NOT NULL DEFAULT '01');
INSERT INTO rep_reporte_categoria (id, reporte_categoria, active) VALUES (4, 'OT', 1), (5, 'OTP', 0);
CREATE TABLE gen_archivo (id INTEGER PRIMARY KEY, archivo TEXT NOT NULL, tabla TEXT NOT NULL, idObjeto TEXT NOT NULL, id_tipoArchivo INT NOT NULL, archivoBinario BLOB, active BOOLEAN NOT NULL DEFAULT 1, eid TEXT NOT NULL DEFAULT '01');
INSERT INTO gen_archivo (archivo, tabla, idObjeto, id_tipoArchivo, archivoBinario) VALUES ('acta.pdf', 'doc_documento_ot', '1', 1, NULL), ('foto1.jpg', 'doc_documento_ot', '1', 2, NULL),
 ('foto2.jpg', 'doc_documento_ot', '1', 2, X'FFD8'), ('informe.pdf', 'doc_documento_ot', '3', 1, X'2550');

CREATE VIEW view_doc_documento AS SELECT d.*, s.subtipoDocumento_codigo AS doc_subtipoDocumento_subtipoDocumento_codigo FROM doc_documento d LEFT JOIN doc_subtipoDocumento s ON s.id = d.id_subtipoDocumento;
CREATE VIEW view_gen_familia AS SELECT f.*, IFNULL(p.familia, '') AS gen_familia_padre_familia FROM gen_familia f LEFT JOIN gen_familia p ON p.id = f.id_familia;
CREATE VIEW view_cat_catalogo_equipo AS SELECT c.*, f.familia_codigo AS cat_catalogo_equipo_gen_familia_familia_codigo FROM [cat_catalogo.equipo] c LEFT JOIN gen_familia f ON f.id = c.id_familia;
CREATE VIEW view_cat_catalogo_repuesto AS SELECT id, [catalogo.repuesto], codigo, precioVenta AS cat_catalogo_repuesto_precioVenta, existencia AS cat_catalogo_bodega_existencia, notas, active, eid FROM [cat_catalogo.repuesto];
CREATE VIEW view_doc_flujoDocumento AS SELECT f.*, d.prefijo AS doc_subtipoDocumento_destino_prefijo, d.subtipoDocumento AS doc_subtipoDocumento_destino_subtipoDocumento FROM doc_flujoDocumento f JOIN doc_subtipoDocumento d ON d.id = f.id_subtipoDocumento_destino;
CREATE VIEW view_cat_atributo AS SELECT * FROM cat_atributo;
CREATE VIEW view_equ_opcionAtributo AS SELECT * FROM equ_opcionAtributo;
CREATE VIEW view_equ_equipo AS SELECT * FROM equ_equipo;
CREATE VIEW view_equ_equipoAtributo AS SELECT * FROM equ_equipoAtributo;
CREATE VIEW view_doc_documentoAtributo AS SELECT * FROM doc_documentoAtributo;
CREATE VIEW view_doc_estadoTipoDocumento AS SELECT * FROM doc_estadoTipoDocumento;
CREATE VIEW view_doc_subtipoDocumento AS SELECT * FROM doc_subtipoDocumento;
CREATE VIEW view_doc_prioridadDocumento AS SELECT * FROM doc_prioridadDocumento;
CREATE VIEW view_gen_config AS SELECT * FROM gen_config;
CREATE VIEW view_gen_zona AS SELECT * FROM gen_zona;
CREATE VIEW view_gen_ubicacion AS SELECT * FROM gen_ubicacion;
CREATE VIEW view_ter_sucursal AS SELECT * FROM ter_sucursal;
CREATE VIEW view_gui_funcionalidad AS SELECT * FROM gui_funcionalidad;
CREATE VIEW view_rep_reporte_categoria AS SELECT * FROM rep_reporte_categoria;
CREATE VIEW view_gen_archivo AS SELECT * FROM gen_archivo;
CREATE TABLE doc_prefijo (id INTEGER PRIMARY KEY, prefijo TEXT NOT NULL, active BOOLEAN NOT NULL DEFAULT 1, eid TEXT NOT NULL DEFAULT '01');
INSERT INTO doc_prefijo (id, prefijo) VALUES (1, 'OTC'), (2, 'OTP'), (3, 'FAC');
CREATE VIEW view_doc_prefijo AS SELECT * FROM doc_prefijo;
CREATE VIEW view_seg_usuario AS SELECT * FROM seg_usuario;

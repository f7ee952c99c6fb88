-- Esquema y datos de demostración (empresa 1, usuario 1).
create table doc_tipoDocumento (id int, eid int, esSalida bit);
create table doc_subtipoDocumento (id int, eid int, id_tipoDocumento int);
create table doc_estadoTipoDocumento (id int, eid int, id_tipoDocumento int, estadoTipoDocumento varchar, estadoTipoDocumento_codigo varchar,
    color varchar, orden int, descripcion varchar, afectaInventario bit, observacionesObligatorio bit, motivoObligatorio bit);
create table doc_estadotipodocumento_subtipodocumento (eid int, id_subtipodocumento int, rol varchar, id_estadotipodocumento int, id_estadotipodocumento_destino int, active bit);
create table doc_motivo (id int, eid int, motivo varchar, id_estadoTipoDocumento int);
create table doc_documento (id int, eid int, id_tipodocumento int, id_subtipoDocumento int, id_estadoTipoDocumento int, id_moneda int, id_documento int);
create table doc_item (eid int, id_documento int, id_elemento int);
create table gen_moneda (id int, eid int, cambio real);
create table gen_envioCorreo (eid int, envioCorreo varchar, envioCorreo_codigo varchar, estrategia int, id_subTipoDocumento int, id_estadotipodocumento int, id_reporte int);
create table gen_config (id int, eid int, modulo varchar, config varchar, valor varchar);
create table cnt_visitaFija (eid int, [id_documento.ot] int, active bit);
create table equ_trazabilidad (eid int, id_documento int, [id_documento.alquiler] int);
create table seg_permiso (eid int, rol varchar, tabla varchar, accion varchar);

insert into doc_tipoDocumento values (2, 1, 0), (3, 1, 1);
insert into doc_subtipoDocumento values (1, 1, 2), (3, 1, 3), (12, 1, 5);
insert into doc_estadoTipoDocumento values
    (1, 1, 2, 'Abierta', 'ABI', '#FFFF99', 1, 'Reabierta', 0, 0, 0),
    (2, 1, 2, 'En proceso', 'PRO', '#99CCFF', 2, 'En curso', 0, 0, 0),
    (3, 1, 2, 'Cancelada', 'CAN', '#FF9999', 3, 'Se anula', 0, 0, 1),
    (4, 1, 2, 'Cerrada', 'CER', '#99FF99', 4, 'Terminada', 1, 1, 0),
    (5, 1, 3, 'Abierta', 'ABI', '#FFFF99', 1, '', 0, 0, 0),
    (6, 1, 3, 'Cerrada', 'CER', '#99FF99', 2, 'Entregada', 1, 0, 0),
    (7, 1, 5, 'Recibida', 'REC', '#FFFF99', 1, '', 0, 0, 0),
    (8, 1, 5, 'Reparada', 'REP', '#99CCFF', 2, '', 0, 0, 0),
    (9, 1, 5, 'Cerrada', 'CER', '#99FF99', 3, 'Entregada', 1, 0, 0);
insert into doc_estadotipodocumento_subtipodocumento values
    (1, 1, 'admin', 2, 1, 1), (1, 1, 'admin', 2, 3, 1), (1, 1, 'admin', 2, 4, 1), (1, 1, 'admin', 2, 6, 1),
    (1, 1, 'tecnico', 2, 1, 1), (1, 1, 'tecnico', 2, 4, 1),
    (1, 3, 'admin', 5, 6, 1), (1, 12, 'admin', 7, 8, 1), (1, 12, 'admin', 7, 9, 1);
insert into doc_motivo values (1, 1, 'Solicitud del cliente', 3), (2, 1, 'Documento duplicado', 3);
-- 4: alquiler; 6: OT padre de las reparaciones 5 (sin el elemento 101) y 7
insert into doc_documento values (1, 1, 2, 1, 2, 1, 4), (2, 1, 2, 1, 2, 2, 0), (3, 1, 3, 3, 5, 2, 4), (4, 1, 6, 0, 0, 1, 0),
    (5, 1, 5, 12, 7, 1, 6), (6, 1, 2, 1, 1, 1, 0), (7, 1, 5, 12, 7, 1, 6);
insert into doc_item values (1, 6, 100), (1, 6, 101), (1, 5, 100), (1, 7, 100), (1, 7, 101);
insert into gen_moneda values (1, 1, 1), (2, 1, 4000.5);
insert into gen_envioCorreo values (1, 'Acta de cancelación', '41', 1, 1, 3, 10), (1, 'Acta de cierre', '42', 1, 1, 4, 11), (1, 'Orden abierta', '43', 0, 1, 1, 12);
insert into gen_config values (1, 1, 'documentos', 'devolverElementosOT', '0');
insert into cnt_visitaFija values (1, 1, 1);
insert into equ_trazabilidad values (1, 1, 4), (1, 3, 4);
insert into seg_permiso values (1, 'admin', 'gen_moneda', 'editar');

-- Seed data (MariaDB): what the jobs look up by literal code. No user ships: README says how to add the first one.
-- Values marked (configurar) are the owner's to fill in (ucGruposEnumeraciones).

INSERT INTO gruposenumeraciones (Grupo, Descripcion, Oculto) VALUES
  ('CABA', 'Causas de baja de recibos y pólizas', 0),
  ('CABAAMO', 'Causas de baja de amortizaciones', 0),
  ('CAMPSMS', 'Campañas de SMS', 0),
  ('CARGOS', 'Cargos de personas de contacto', 0),
  ('DEPART', 'Departamentos de compañías', 0),
  ('CAUD', 'Causas de devolución bancaria', 0),
  ('CCAA', 'Comunidades autónomas (código DGS)', 0),
  ('CAUSIN', 'Causas de siniestros', 0),
  ('CCA', 'Cuentas de cargo y abono', 0),
  ('COOEVF', 'Códigos de error Verifactu', 0),
  ('CULPA', 'Culpabilidad en siniestros', 0),
  ('DOCRAM', 'Documentos a solicitar por ramo', 0),
  ('DUR', 'Duración de pólizas', 0),
  ('FAMDGS', 'Familias de ramos DGS', 0),
  ('FAMRAM', 'Familias de ramos', 0),
  ('GRU', 'Grupos de ramos', 0),
  ('GRUPLA', 'Grupos de plantillas', 0),
  ('MODPOLAGRA', 'Modificaciones de pólizas agrarias', 0),
  ('PIVA', 'Porcentajes de IVA', 0),
  ('SEXO', 'Sexo', 0),
  ('TCO', 'Tipos de cobro', 0),
  ('TEMAS', 'Temas de la aplicación', 0),
  ('TFVF', 'Tipos de factura Verifactu', 0),
  ('TGP', 'Tipos de gestión de pólizas', 0),
  ('TGS-CLASE', 'Clases de gestión de siniestros', 0),
  ('TGS-DEST', 'Destinatarios de gestiones de siniestros', 0),
  ('TIPDIR', 'Tipos de dirección', 0),
  ('TIPP', 'Tipos de pago', 0),
  ('TIPREM', 'Tipos de remesa', 0),
  ('TIPTRA', 'Tipos de tramitación de siniestros', 0),
  ('TRC', 'Tipos de recibo', 0),
  ('TTVF', 'Tipos de transmisión Verifactu', 0),
  ('ORGADMIN', 'Órgano de administración', 0),
  ('SITR', 'Situaciones de recibos', 0),
  ('TIPFIC', 'Tipos de fichero', 0),
  ('TIPLIQ', 'Tipos de liquidación con compañías', 0),
  ('TIPLIQAG', 'Tipos de liquidación a agentes', 0),
  ('CONT', 'Contadores', 0),
  ('CONTA', 'Contabilidad', 0),
  ('CONF', 'Configuración', 0),
  ('DATEMP', 'Datos de la empresa', 0),
  ('DECCORREDORES', 'Declaración anual de corredores', 0);


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'CABA.05N' AS Codigo, 'Baja a los cinco años' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'CABA.CIE' AS Codigo, 'Anulado por la compañía (fichero EIAC)' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'CABA.DES' AS Codigo, 'Descobro (devolución del cobro)' AS Descripcion, 3 AS Orden, NULL AS V1
  UNION ALL SELECT 'CABA.DUP' AS Codigo, 'Duplicado' AS Descripcion, 4 AS Orden, NULL AS V1
  UNION ALL SELECT 'CABA.ER' AS Codigo, 'Error' AS Descripcion, 5 AS Orden, NULL AS V1
  UNION ALL SELECT 'CABA.PGD' AS Codigo, 'Pagado directamente' AS Descripcion, 6 AS Orden, NULL AS V1
  UNION ALL SELECT 'CABA.PGO' AS Codigo, 'Pagado en compañía' AS Descripcion, 7 AS Orden, NULL AS V1
  UNION ALL SELECT 'CABA.SUPL' AS Codigo, 'Baja por suplemento' AS Descripcion, 8 AS Orden, NULL AS V1
  UNION ALL SELECT 'CABA.SUST' AS Codigo, 'Sustituido' AS Descripcion, 9 AS Orden, NULL AS V1
  UNION ALL SELECT 'CABA.VENCI' AS Codigo, 'Vencimiento (pago único)' AS Descripcion, 10 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'CABA';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'CABAAMO.ANULADO' AS Codigo, 'Recibo anulado' AS Descripcion, 1 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'CABAAMO';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'CAMPSMS.1' AS Codigo, 'Campaña general' AS Descripcion, 1 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'CAMPSMS';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'CARGOS.DIRECTOR' AS Codigo, 'Director' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'CARGOS.ADMINISTRATIVO' AS Codigo, 'Administrativo' AS Descripcion, 2 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'CARGOS';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'DEPART.SINIESTROS' AS Codigo, 'Siniestros' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'DEPART.ADMINISTRACION' AS Codigo, 'Administración' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'DEPART.PRODUCCION' AS Codigo, 'Producción' AS Descripcion, 3 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'DEPART';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'CAUD.AC01' AS Codigo, 'IBAN incorrecto' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'CAUD.AM04' AS Codigo, 'Fondos insuficientes' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'CAUD.MD06' AS Codigo, 'Devolución solicitada por el cliente' AS Descripcion, 3 AS Orden, NULL AS V1
  UNION ALL SELECT 'CAUD.MS02' AS Codigo, 'Motivo no especificado por el cliente' AS Descripcion, 4 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'CAUD';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'CAUSIN.COLISION' AS Codigo, 'Colisión' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'CAUSIN.ROBO' AS Codigo, 'Robo' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'CAUSIN.INCENDIO' AS Codigo, 'Incendio' AS Descripcion, 3 AS Orden, NULL AS V1
  UNION ALL SELECT 'CAUSIN.AGUA' AS Codigo, 'Daños por agua' AS Descripcion, 4 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'CAUSIN';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'CCA.SELTEFEN' AS Codigo, 'Cuenta de la correduría' AS Descripcion, 1 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'CCA';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'CULPA.ASEGURADO' AS Codigo, 'Culpa del asegurado' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'CULPA.CONTRARIO' AS Codigo, 'Culpa del contrario' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'CULPA.COMPARTIDA' AS Codigo, 'Culpa compartida' AS Descripcion, 3 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'CULPA';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'DOCRAM.MDTO' AS Codigo, 'Mandato SEPA' AS Descripcion, 1 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'DOCRAM';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'DUR.A' AS Codigo, 'Anual' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'DUR.D' AS Codigo, 'Temporal' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'DUR.U' AS Codigo, 'Pago único' AS Descripcion, 3 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'DUR';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'FAMDGS.01' AS Codigo, 'Accidentes' AS Descripcion, 1 AS Orden, 1 AS V1
  UNION ALL SELECT 'FAMDGS.02', 'Enfermedad', 2, 2
  UNION ALL SELECT 'FAMDGS.03', 'Asistencia sanitaria', 3, 3
  UNION ALL SELECT 'FAMDGS.04', 'Dependencia', 4, 4
  UNION ALL SELECT 'FAMDGS.05', 'Vehículos terrestres', 5, 5
  UNION ALL SELECT 'FAMDGS.06', 'Vehículos ferroviarios, aéreos y marítimos', 6, 6
  UNION ALL SELECT 'FAMDGS.07', 'Mercancías transportadas', 7, 7
  UNION ALL SELECT 'FAMDGS.12', 'Incendio y elementos naturales', 8, 12
  UNION ALL SELECT 'FAMDGS.13', 'Multirriesgo del hogar', 9, 13
  UNION ALL SELECT 'FAMDGS.14', 'Multirriesgo de comercio', 10, 14
  UNION ALL SELECT 'FAMDGS.15', 'Multirriesgo de comunidades', 11, 15
  UNION ALL SELECT 'FAMDGS.16', 'Multirriesgo industrial', 12, 16
  UNION ALL SELECT 'FAMDGS.17', 'Otros daños a los bienes', 13, 17
  UNION ALL SELECT 'FAMDGS.18', 'Responsabilidad civil de vehículos terrestres automóviles', 14, 18
  UNION ALL SELECT 'FAMDGS.19', 'Responsabilidad civil general', 15, 19
  UNION ALL SELECT 'FAMDGS.20', 'Crédito y caución', 16, 20
  UNION ALL SELECT 'FAMDGS.21', 'Pérdidas pecuniarias diversas', 17, 21
  UNION ALL SELECT 'FAMDGS.22', 'Defensa jurídica y asistencia', 18, 22
  UNION ALL SELECT 'FAMDGS.23', 'Decesos', 19, 23
  UNION ALL SELECT 'FAMDGS.24', 'VIDA riesgo', 20, 24
  UNION ALL SELECT 'FAMDGS.25', 'VIDA ahorro', 21, 25) x JOIN gruposenumeraciones g ON g.Grupo = 'FAMDGS';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'FAMRAM.AU' AS Codigo, 'Automóviles' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'FAMRAM.HO' AS Codigo, 'Hogar' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'FAMRAM.DI' AS Codigo, 'Diversos' AS Descripcion, 3 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'FAMRAM';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'GRUPLA.ACCIDENTESINDAXA' AS Codigo, 'Accidentes individuales AXA' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.AV-RECIBOS' AS Codigo, 'Avisos de recibos' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.CASETASRIEGOAXA' AS Codigo, 'Casetas de riego AXA' AS Descripcion, 3 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.CSV' AS Codigo, 'Plantillas CSV' AS Descripcion, 4 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.FACREC' AS Codigo, 'Facturas recibidas' AS Descripcion, 5 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.FACTURAAG' AS Codigo, 'Facturas de agentes' AS Descripcion, 6 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.INFORMES' AS Codigo, 'Informes' AS Descripcion, 6 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.LIQVIA' AS Codigo, 'Liquidaciones de viajes' AS Descripcion, 7 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.PATINETES' AS Codigo, 'Patinetes' AS Descripcion, 8 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.POLIZASG' AS Codigo, 'Pólizas de seguros generales' AS Descripcion, 9 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.PRESUPUESTOTRACTORES' AS Codigo, 'Presupuesto de tractores' AS Descripcion, 10 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.RCCABALLOS' AS Codigo, 'RC caballos' AS Descripcion, 11 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.RCCOTOSCAZACASER' AS Codigo, 'RC cotos de caza CASER' AS Descripcion, 12 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.RCMAQUINARIAAGRICOLA' AS Codigo, 'RC maquinaria agrícola' AS Descripcion, 13 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.RCPERROS' AS Codigo, 'RC perros' AS Descripcion, 14 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.RCSOCIOSCASER' AS Codigo, 'RC socios CASER' AS Descripcion, 15 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.RCSOCIOSZURICH' AS Codigo, 'RC socios Zurich' AS Descripcion, 16 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.RECIBOS' AS Codigo, 'Recibos' AS Descripcion, 17 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.SALUDMAPFRE' AS Codigo, 'Salud MAPFRE' AS Descripcion, 18 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.TARIFICADORMAQUINARIA' AS Codigo, 'Tarificador de maquinaria' AS Descripcion, 19 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.TRACTORESAXA' AS Codigo, 'Tractores AXA' AS Descripcion, 20 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.TRACTORESEUROP' AS Codigo, 'Tractores Europ Assistance' AS Descripcion, 21 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.TRANSPORTESAXA' AS Codigo, 'Transportes AXA' AS Descripcion, 22 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.VENCRU' AS Codigo, 'Venta cruzada' AS Descripcion, 23 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.XLS' AS Codigo, 'Hojas XLS' AS Descripcion, 24 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.XLSX' AS Codigo, 'Hojas XLSX' AS Descripcion, 25 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'GRUPLA';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'MODPOLAGRA.SUPERFICIE' AS Codigo, 'Superficie' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'MODPOLAGRA.PRODUCCION' AS Codigo, 'Producción' AS Descripcion, 2 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'MODPOLAGRA';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'PIVA.21' AS Codigo, '21 %' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'PIVA.10' AS Codigo, '10 %' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'PIVA.4' AS Codigo, '4 %' AS Descripcion, 3 AS Orden, NULL AS V1
  UNION ALL SELECT 'PIVA.0' AS Codigo, 'Exento' AS Descripcion, 4 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'PIVA';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'SEXO.H' AS Codigo, 'Hombre' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'SEXO.M' AS Codigo, 'Mujer' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'SEXO.E' AS Codigo, 'Empresa' AS Descripcion, 3 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'SEXO';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'TCO.A' AS Codigo, 'Anual' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'TCO.B' AS Codigo, 'Bimestral' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'TCO.C' AS Codigo, 'Cuatrimestral' AS Descripcion, 3 AS Orden, NULL AS V1
  UNION ALL SELECT 'TCO.M' AS Codigo, 'Mensual' AS Descripcion, 4 AS Orden, NULL AS V1
  UNION ALL SELECT 'TCO.S' AS Codigo, 'Semestral' AS Descripcion, 5 AS Orden, NULL AS V1
  UNION ALL SELECT 'TCO.T' AS Codigo, 'Trimestral' AS Descripcion, 6 AS Orden, NULL AS V1
  UNION ALL SELECT 'TCO.U' AS Codigo, 'Pago único' AS Descripcion, 7 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'TCO';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'TEMAS.OFFICE2019COLORFUL' AS Codigo, 'Office 2019 Colorful' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'TEMAS.OFFICE2010BLACK' AS Codigo, 'Office 2010 Black' AS Descripcion, 2 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'TEMAS';
-- The theme name that log-in and the user screens apply (ApplicationThemeName).
UPDATE enumeraciones SET ValorAlfabetico1 = 'Office2019Colorful' WHERE Codigo = 'TEMAS.OFFICE2019COLORFUL';
UPDATE enumeraciones SET ValorAlfabetico1 = 'Office2010Black' WHERE Codigo = 'TEMAS.OFFICE2010BLACK';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'TFVF.F1' AS Codigo, 'Factura completa' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'TFVF.R1' AS Codigo, 'Factura rectificativa' AS Descripcion, 2 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'TFVF';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'TGP.OTRAS' AS Codigo, 'Otras gestiones' AS Descripcion, 1 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'TGP';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'TGS-CLASE.CARTA' AS Codigo, 'Carta' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'TGS-CLASE.LLAMADA' AS Codigo, 'Llamada' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'TGS-CLASE.NOTA' AS Codigo, 'Nota' AS Descripcion, 3 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'TGS-CLASE';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'TGS-DEST.AGENTE' AS Codigo, 'Agente' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'TGS-DEST.CONTRARIO' AS Codigo, 'Contrario' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'TGS-DEST.TALLER' AS Codigo, 'Taller' AS Descripcion, 3 AS Orden, NULL AS V1
  UNION ALL SELECT 'TGS-DEST.TOMADOR' AS Codigo, 'Tomador' AS Descripcion, 4 AS Orden, NULL AS V1
  UNION ALL SELECT 'TGS-DEST.compania' AS Codigo, 'Compañía' AS Descripcion, 5 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'TGS-DEST';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'TIPDIR.CORREO' AS Codigo, 'Correspondencia' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPDIR.FISCAL' AS Codigo, 'Fiscal' AS Descripcion, 2 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'TIPDIR';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'TIPP.AG' AS Codigo, 'Pago al agente' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPP.BA' AS Codigo, 'Domiciliación bancaria' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPP.CIA' AS Codigo, 'Pago en compañía' AS Descripcion, 3 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPP.CTA' AS Codigo, 'Cuenta del cliente' AS Descripcion, 4 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPP.FAE' AS Codigo, 'Facturación externa' AS Descripcion, 5 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPP.PE' AS Codigo, 'Pago en efectivo' AS Descripcion, 6 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'TIPP';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'TIPREM.AG' AS Codigo, 'Remesa de agentes' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPREM.BA' AS Codigo, 'Remesa bancaria' AS Descripcion, 2 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'TIPREM';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'TIPTRA.CONVENCIONAL' AS Codigo, 'Convencional' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPTRA.CICOS' AS Codigo, 'CICOS' AS Descripcion, 2 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'TIPTRA';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'TRC.E' AS Codigo, 'Emisión' AS Descripcion, 1 AS Orden, 0 AS V1
  UNION ALL SELECT 'TRC.ES' AS Codigo, 'Extorno' AS Descripcion, 2 AS Orden, 0 AS V1
  UNION ALL SELECT 'TRC.EX' AS Codigo, 'Suplemento' AS Descripcion, 3 AS Orden, 0 AS V1
  UNION ALL SELECT 'TRC.C' AS Codigo, 'Cartera' AS Descripcion, 4 AS Orden, 1 AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'TRC';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'TTVF.ALTA' AS Codigo, 'Alta' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'TTVF.ANULACION' AS Codigo, 'Anulación' AS Descripcion, 2 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'TTVF';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'SITR.1' AS Codigo, 'Pendiente de facturar' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'SITR.FA' AS Codigo, 'Facturado' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'SITR.RE' AS Codigo, 'Remesado' AS Descripcion, 3 AS Orden, NULL AS V1
  UNION ALL SELECT 'SITR.DB' AS Codigo, 'Devuelto por el banco' AS Descripcion, 4 AS Orden, NULL AS V1
  UNION ALL SELECT 'SITR.DC' AS Codigo, 'Descobrado' AS Descripcion, 5 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'SITR';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'TIPFIC.ADJCOR' AS Codigo, 'Adjunto de correo' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPFIC.CAR' AS Codigo, 'Carta' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPFIC.DEVSEPA' AS Codigo, 'Devolución SEPA' AS Descripcion, 3 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPFIC.DOCPOL' AS Codigo, 'Documento de póliza' AS Descripcion, 4 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPFIC.EXPAGE' AS Codigo, 'Expediente de agente' AS Descripcion, 5 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPFIC.FR' AS Codigo, 'Factura recibida' AS Descripcion, 6 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPFIC.GESSIN' AS Codigo, 'Gestión de siniestro' AS Descripcion, 7 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPFIC.OTROS' AS Codigo, 'Otros' AS Descripcion, 8 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPFIC.PLANTILLA' AS Codigo, 'Plantilla' AS Descripcion, 9 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPFIC.REMRSG' AS Codigo, 'Remesa de recibos' AS Descripcion, 10 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPFIC.SEPA3414' AS Codigo, 'Transferencia SEPA 34.14' AS Descripcion, 11 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPFIC.TGS' AS Codigo, 'Carta de tipo de gestión de siniestro' AS Descripcion, 12 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'TIPFIC';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'TIPLIQ.LIQUIDACION' AS Codigo, 'Liquidación' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPLIQ.DESCOBRO' AS Codigo, 'Descobro' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPLIQ.DEVUELTO' AS Codigo, 'Devuelto' AS Descripcion, 3 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'TIPLIQ';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'TIPLIQAG.LIQUIDACION' AS Codigo, 'Liquidación' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPLIQAG.REGUL' AS Codigo, 'Regularización' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPLIQAG.LIQOBJ' AS Codigo, 'Liquidación por objetivos' AS Descripcion, 3 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'TIPLIQAG';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'CONT.NUMGEN' AS Codigo, 'Número de generación contable' AS Descripcion, 1 AS Orden, 0 AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'CONT';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'CONTA.DIACUEN' AS Codigo, 'Días de cuenta' AS Descripcion, 1 AS Orden, 0 AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'CONTA';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'CONF.0013' AS Codigo, 'Credenciales del servicio de Zurich (configurar)' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'CONF.EMAILCONTA' AS Codigo, 'Correo de contabilidad (configurar)' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'CONF.EMAILERR' AS Codigo, 'Correo que recibe los errores del programa (configurar)' AS Descripcion, 7 AS Orden, NULL AS V1
  UNION ALL SELECT 'CONF.EMAILEIAC' AS Codigo, 'Correo que recibe el resumen de los ficheros de compañías (configurar)' AS Descripcion, 8 AS Orden, NULL AS V1
  UNION ALL SELECT 'CONF.IBANR' AS Codigo, 'IBAN de remesas (configurar)' AS Descripcion, 3 AS Orden, NULL AS V1
  UNION ALL SELECT 'CONF.PIVA' AS Codigo, 'Porcentaje de IVA' AS Descripcion, 4 AS Orden, 21 AS V1
  UNION ALL SELECT 'CONF.VERCL' AS Codigo, 'Última versión del programa' AS Descripcion, 5 AS Orden, NULL AS V1
  UNION ALL SELECT 'CONF.VERIFACTU' AS Codigo, 'Verifactu activo' AS Descripcion, 6 AS Orden, 0 AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'CONF';
-- Fecha1: the day from which agents' invoices go to Verifactu (dxwInicio.EstableceAlerta), the day the database is made.
UPDATE enumeraciones SET Fecha1 = CURDATE() WHERE Codigo = 'CONF.VERIFACTU';
UPDATE enumeraciones SET ValorAlfabetico1 = 'errores@correduria.example' WHERE Codigo = 'CONF.EMAILERR';
UPDATE enumeraciones SET ValorAlfabetico1 = 'ficheros@correduria.example' WHERE Codigo = 'CONF.EMAILEIAC';
-- ValorAlfabeticoLargo: the accounting address that receives the listing of the settlements paid to insurers.
UPDATE enumeraciones SET ValorAlfabeticoLargo = 'contabilidad@correduria.example' WHERE Codigo = 'CONF.EMAILCONTA';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'DATEMP.CIF' AS Codigo, 'CIF de la empresa (configurar)' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'DATEMP.CPO' AS Codigo, 'Código postal (configurar)' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'DATEMP.DOMICILIO' AS Codigo, 'Domicilio (configurar)' AS Descripcion, 3 AS Orden, NULL AS V1
  UNION ALL SELECT 'DATEMP.IBANR' AS Codigo, 'IBAN de la empresa (configurar)' AS Descripcion, 4 AS Orden, NULL AS V1
  UNION ALL SELECT 'DATEMP.POBLACION' AS Codigo, 'Población (configurar)' AS Descripcion, 5 AS Orden, NULL AS V1
  UNION ALL SELECT 'DATEMP.RAZONSOCIAL' AS Codigo, 'Razón social de la empresa (configurar)' AS Descripcion, 6 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'DATEMP';
UPDATE enumeraciones SET ValorAlfabetico1 = '' WHERE Codigo = 'DATEMP.CIF';
-- ValorAlfabeticoLargo: the company's name, which the brokers' annual return's declarant section writes.
UPDATE enumeraciones SET ValorAlfabeticoLargo = '(configurar)' WHERE Codigo = 'DATEMP.RAZONSOCIAL';
-- ValorAlfabetico2: the ledger account of that bank (the receipts' remittance and the bank returns' entry post to it), to be opened in each year.
UPDATE enumeraciones SET ValorAlfabetico2 = '57200000' WHERE Codigo = 'DATEMP.IBANR';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'DECCORREDORES.MODELO02_1' AS Codigo, 'Modelo 02 apartado 1' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'DECCORREDORES.MODELO02_2' AS Codigo, 'Modelo 02 apartado 2' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'DECCORREDORES.MODELO02_3' AS Codigo, 'Modelo 02 apartado 3' AS Descripcion, 3 AS Orden, NULL AS V1
  UNION ALL SELECT 'DECCORREDORES.MODELO1.1_HORASTRTA' AS Codigo, 'Horas trabajadas' AS Descripcion, 4 AS Orden, NULL AS V1
  UNION ALL SELECT 'DECCORREDORES.MODELO1.1_MEDIOSPER' AS Codigo, 'Medios personales' AS Descripcion, 5 AS Orden, NULL AS V1
  UNION ALL SELECT 'DECCORREDORES.MODELO1.1_MPAFECTADOS' AS Codigo, 'Medios personales afectados' AS Descripcion, 6 AS Orden, NULL AS V1
  UNION ALL SELECT 'DECCORREDORES.MODELO1.1_SEDEPRO' AS Codigo, 'Sede profesional' AS Descripcion, 7 AS Orden, NULL AS V1
  UNION ALL SELECT 'DECCORREDORES.MODELO1.1_SUCURSAL' AS Codigo, 'Sucursal' AS Descripcion, 8 AS Orden, NULL AS V1
  UNION ALL SELECT 'DECCORREDORES.MODELO1.2' AS Codigo, 'Modelo 1.2' AS Descripcion, 9 AS Orden, NULL AS V1
  UNION ALL SELECT 'DECCORREDORES.MODELO2.1_POLIZASCOLEC' AS Codigo, 'Pólizas colectivas' AS Descripcion, 10 AS Orden, NULL AS V1
  UNION ALL SELECT 'DECCORREDORES.PERSONAENCARGADA' AS Codigo, 'Persona encargada' AS Descripcion, 11 AS Orden, NULL AS V1
  UNION ALL SELECT 'DECCORREDORES.SOCIO' AS Codigo, 'Socio' AS Descripcion, 12 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'DECCORREDORES';

-- Permissions the screens check (Utilidades.ObtienePermisos by Codigo); the group ADMINISTRADORES holds all of them.
INSERT INTO permisos (idPermiso, Codigo, permiso, Descripcion, activo) VALUES
  (1, 'AP.ADMINISTRADOR', 'Administrador', 'Acceso a AP.ADMINISTRADOR', 1),
  (2, 'AP.ADMINISTRADORES', 'Administradores', 'Acceso a AP.ADMINISTRADORES', 1),
  (3, 'AP.ADMINISTRATIVOS', 'Administrativos', 'Acceso a AP.ADMINISTRATIVOS', 1),
  (4, 'AP.AGENTES', 'Agentes', 'Acceso a AP.AGENTES', 1),
  (5, 'AP.BANCOS', 'Bancos', 'Acceso a AP.BANCOS', 1),
  (6, 'AP.CALIDAD', 'Calidad', 'Acceso a AP.CALIDAD', 1),
  (7, 'AP.COMPANIAS', 'Companias', 'Acceso a AP.COMPANIAS', 1),
  (8, 'AP.CONTABILIDAD', 'Contabilidad', 'Acceso a AP.CONTABILIDAD', 1),
  (9, 'AP.ENTIDADES', 'Entidades', 'Acceso a AP.ENTIDADES', 1),
  (10, 'AP.GRUPOSENUMERACIONES', 'Gruposenumeraciones', 'Acceso a AP.GRUPOSENUMERACIONES', 1),
  (11, 'AP.GRUPOSUSUARIOS', 'Gruposusuarios', 'Acceso a AP.GRUPOSUSUARIOS', 1),
  (12, 'AP.IMPORTACIONES', 'Importaciones', 'Acceso a AP.IMPORTACIONES', 1),
  (13, 'AP.PERMISOS', 'Permisos', 'Acceso a AP.PERMISOS', 1),
  (14, 'AP.PLANTILLAS', 'Plantillas', 'Acceso a AP.PLANTILLAS', 1),
  (15, 'AP.PROCESOS', 'Procesos', 'Acceso a AP.PROCESOS', 1),
  (16, 'AP.RAMOS', 'Ramos', 'Acceso a AP.RAMOS', 1),
  (17, 'AP.SEG-AGRARIOS', 'Seg-Agrarios', 'Acceso a AP.SEG-AGRARIOS', 1),
  (18, 'AP.SEG-CONTABILIDAD', 'Seg-Contabilidad', 'Acceso a AP.SEG-CONTABILIDAD', 1),
  (19, 'AP.SEG-GENERALES', 'Seg-Generales', 'Acceso a AP.SEG-GENERALES', 1),
  (20, 'AP.SINIESTROS-SG', 'Siniestros-Sg', 'Acceso a AP.SINIESTROS-SG', 1),
  (21, 'AP.USUARIOS', 'Usuarios', 'Acceso a AP.USUARIOS', 1),
  (22, 'SUPERUSUARIO', 'Superusuario', 'Acceso a SUPERUSUARIO', 1);

-- One permission per template group, with the group's code (ucPlantillas: Modificar lets a user edit the group's templates).
INSERT INTO permisos (Codigo, permiso, Descripcion, activo)
SELECT e.Codigo, e.Descripcion, CONCAT('Plantillas: ', e.Descripcion), 1 FROM enumeraciones e JOIN gruposenumeraciones g ON g.idGrupoEnumeracion = e.idGrupoEnumeracion WHERE g.Grupo = 'GRUPLA';

-- The accounting company a new fiscal year belongs to (ucEjercicioContable takes the first one not dropped).
INSERT INTO empresascontables (EmpresaContable) VALUES ('Empresa (configurar)');

INSERT INTO gruposmenus (idGrupoMenu, Descripcion) VALUES (1, 'Menú completo');
INSERT INTO gruposusuarios (idGrupo, Nombre, Descripcion, idGrupoMenu) VALUES (1, 'ADMINISTRADORES', 'Administradores: todos los permisos y el menú completo', 1);
INSERT INTO autorizacionesgrupos (idPermiso, idGrupo, PermitirConsultas, PermitirNuevos, PermitirModificaciones, PermitirEliminaciones, PermitirExportar, PermitirImpresiones, OtrosPermisos)
SELECT idPermiso, 1, 1, 1, 1, 1, 1, 1, 1 FROM permisos;

-- Menu (dxwInicio.GeneraGruposNavegacion): one parent per area in the menu group; one child per job the menu opens, in no
-- group, reached through its parent (GeneraElementosNavegacion); Accion as Comando.vb parses it; a screen's row carries the
-- permission its ObtienePermisos reads, whose Consultar shows the row and opens the screen.
INSERT INTO menus (idMenus, idGrupoMenu, idMenuPadre, idPermiso, Texto, Accion, Orden, MostrarEnPanel) VALUES
  (1, 1, NULL, NULL, 'Administración', '', 1, 1),
  (2, 1, NULL, NULL, 'Datos maestros', '', 2, 1),
  (3, 1, NULL, NULL, 'Pólizas', '', 3, 1),
  (4, 1, NULL, NULL, 'Recibos', '', 4, 1),
  (5, 1, NULL, NULL, 'Cobros y compañías', '', 5, 1),
  (6, 1, NULL, NULL, 'Agentes', '', 6, 1),
  (7, 1, NULL, NULL, 'Siniestros', '', 7, 1),
  (8, 1, NULL, NULL, 'Agrario', '', 8, 1),
  (9, 1, NULL, NULL, 'Contabilidad', '', 9, 1),
  (10, 1, NULL, NULL, 'DGS', '', 10, 1),
  (11, 1, NULL, NULL, 'Listados', '', 11, 1),
  (12, NULL, 1, NULL, 'Cambio de contraseña', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucCambioContrasenna</PAR>', 1, 1),
  (13, NULL, 1, 21, 'Usuarios', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucUsuarios</PAR>', 2, 1),
  (14, NULL, 1, 11, 'Grupos de usuarios', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucGruposUsuarios</PAR>', 3, 1),
  (15, NULL, 1, 1, 'Permisos', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucPermisos</PAR>', 4, 1),
  (16, NULL, 1, 10, 'Enumeraciones', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucGruposEnumeraciones</PAR>', 5, 1),
  (17, NULL, 1, 14, 'Plantillas', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucPlantillas</PAR>', 6, 1),
  (18, NULL, 1, 15, 'Procesos', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucProcesos</PAR>', 7, 1),
  (19, NULL, 1, 6, 'Departamentos (calidad)', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucDepartamentos</PAR>', 8, 1),
  (20, NULL, 2, 4, 'Agentes', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucAgentes</PAR>', 1, 1),
  (21, NULL, 2, 7, 'Compañías', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucCompanias</PAR>', 2, 1),
  (22, NULL, 2, 16, 'Ramos', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucRamos</PAR>', 3, 1),
  (23, NULL, 2, 16, 'Ramos DGS', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucRamosDGS</PAR>', 4, 1),
  (24, NULL, 2, 9, 'Entidades', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucEntidades</PAR>', 5, 1),
  (25, NULL, 2, 9, 'Clientes sin póliza de auto', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucEntidades</PAR><OPAR>listadoclientesnoauto</OPAR>', 6, 1),
  (26, NULL, 2, 17, 'Líneas agrarias', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucLineas</PAR>', 7, 1),
  (27, NULL, 2, 5, 'Bancos', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucBancos</PAR>', 8, 1),
  (28, NULL, 2, 8, 'Series de facturas', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucSeriesFacturas</PAR>', 9, 1),
  (29, NULL, 2, 20, 'Tipos de gestión de siniestros', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucTiposGestionSiniestros</PAR>', 10, 1),
  (30, NULL, 3, 19, 'Pólizas S.G.', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucPolizasSG</PAR>', 1, 1),
  (31, NULL, 3, 19, 'Promoción CASER 2019-12', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucPolizasSG</PAR><OPAR>listadoofertacaser201912</OPAR>', 2, 1),
  (32, NULL, 3, 19, 'Pólizas sin recibos', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucPolizasSGSinRecibos</PAR>', 3, 1),
  (33, NULL, 3, 19, 'Pólizas de pago único', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucPolizasPagoUnico</PAR>', 4, 1),
  (34, NULL, 3, 19, 'Corrección de pólizas', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucCorreccionPolizas</PAR>', 5, 1),
  (35, NULL, 3, 8, 'Pólizas pagadas en compañía', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucComprobacionPolPagCIA</PAR>', 6, 1),
  (36, NULL, 3, 19, 'Documentación de pólizas', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucDocumentosPolizasSG</PAR>', 7, 1),
  (37, NULL, 3, 19, 'Documentación de pólizas de baja', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucDocumentosPolizasBaja</PAR>', 8, 1),
  (38, NULL, 3, 12, 'Importación de pólizas', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucImportacionPolizas</PAR>', 9, 1),
  (39, NULL, 3, 19, 'Venta cruzada (correo)', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucVentaCruzada</PAR>', 10, 1),
  (40, NULL, 3, 19, 'Venta cruzada (SMS)', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucVentaCruzada</PAR><OPAR>SMS</OPAR>', 11, 1),
  (41, NULL, 3, 19, 'Excel de pólizas', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucExcelPolizas</PAR>', 12, 1),
  (42, NULL, 3, 19, 'Excel con agente', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucExcelConAgente</PAR>', 13, 1),
  (43, NULL, 3, 19, 'Excel con IBAN', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucExcelConIBAN</PAR>', 14, 1),
  (44, NULL, 3, 19, 'Excel de recibos', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucExcelRecibos</PAR>', 15, 1),
  (45, NULL, 3, 19, 'Actualizar asegurados desde Excel', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucActAseguradosDesdeExcel</PAR>', 16, 1),
  (46, NULL, 3, 19, 'Correo de mandatos SEPA no recibidos', '<CLASE>ProcesosYListados</CLASE><SUB>GeneraEmailsMandatosSinRecibir</SUB>', 17, 1),
  (47, NULL, 3, 19, 'Bono Zurich 2020-05: rellenar Excel', '<CLASE>ProcesosYListados</CLASE><SUB>EstableceEmailyTelefonoBonoZurich_2020_05</SUB>', 18, 1),
  (48, NULL, 3, 19, 'Bono Zurich 2020-05: actualizar BD', '<CLASE>ProcesosYListados</CLASE><SUB>EstableceEmailyTelefonoBonoZurich_2020_05_EN_BD</SUB>', 19, 1),
  (49, NULL, 3, 19, 'Situación de recibos AXA', '<CLASE>ProcesosYListados</CLASE><SUB>EstableceSituacionExcelAXA</SUB>', 20, 1),
  (50, NULL, 3, 19, 'Excel para el consejo', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucExcelConsejoCierreAno</PAR>', 21, 1),
  (51, NULL, 4, 19, 'Recibos', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucRecibos</PAR>', 1, 1),
  (52, NULL, 4, 12, 'Importación de recibos', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucImportacionRecibos</PAR>', 2, 1),
  (53, NULL, 4, 12, 'Incorporar recibos Patria Hispania', '<CLASE>ProcesosYListados</CLASE><SUB>IncorporaRecibosPatriaHispania</SUB>', 3, 1),
  (54, NULL, 4, 19, 'Regularizar recibos desde Excel', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucRegularizaRecibosDesdeExcel</PAR>', 4, 1),
  (55, NULL, 4, 19, 'Recibos duplicados', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucRecibosDuplicados</PAR>', 5, 1),
  (56, NULL, 4, 19, 'Recibos pendientes en oficina', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucRecibosPendientesOficina</PAR>', 6, 1),
  (57, NULL, 4, 19, 'Comparativa con el año anterior', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucComparativaAnnoAnterior</PAR>', 7, 1),
  (58, NULL, 4, 3, 'Comunicaciones con agentes', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucComunicacionesConAgentes</PAR><OPAR>1</OPAR>', 8, 1),
  (59, NULL, 4, 19, 'Repetir cartas de remesa', '<CLASE>ProcesosYListados</CLASE><SUB>RepiteCartaRemesa</SUB>', 9, 1),
  (60, NULL, 4, 19, 'Repetir cartas de imperativo', '<CLASE>ProcesosYListados</CLASE><SUB>RepiteCartaImperativo</SUB>', 10, 1),
  (61, NULL, 4, 19, 'Repetir cartas de baja', '<CLASE>ProcesosYListados</CLASE><SUB>RepiteCartaBaja</SUB>', 11, 1),
  (62, NULL, 4, 19, 'Repetir cartas de devueltos', '<CLASE>ProcesosYListados</CLASE><SUB>RepiteCartaDevueltos</SUB>', 12, 1),
  (63, NULL, 4, 8, 'Amortización de recibos', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucAmortizacionesRecibos</PAR>', 13, 1),
  (64, NULL, 4, 8, 'Resumen de amortizaciones', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucResumenAmortizacionesEF</PAR>', 14, 1),
  (65, NULL, 4, 18, 'Mensajes SMS', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucMensajes</PAR>', 15, 1),
  (66, NULL, 5, 8, 'Facturación de recibos', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucFacturacionRecibos</PAR>', 1, 1),
  (67, NULL, 5, 8, 'Remesa de recibos', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucRemesaRecibos</PAR>', 2, 1),
  (68, NULL, 5, 3, 'Remesas', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucRemesas</PAR>', 3, 1),
  (69, NULL, 5, 8, 'Agrupaciones de recibos SEPA', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucAgrupacionesRecibosSEPA</PAR>', 4, 1),
  (70, NULL, 5, 8, 'Devolución SEPA', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucDevolucionSepa</PAR>', 5, 1),
  (71, NULL, 5, 8, 'Asiento de devueltos de banco', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucAsiDevueltosBanco</PAR>', 6, 1),
  (72, NULL, 5, 8, 'Remesa de recibos a agentes', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucRemesaRecibosAgentes</PAR>', 7, 1),
  (73, NULL, 5, 8, 'Apuntes de contado', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucGeneraApuntesContado</PAR>', 8, 1),
  (74, NULL, 5, 8, 'Liquidación a compañías', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucLiquidacionCompania</PAR>', 9, 1),
  (75, NULL, 5, 8, 'Descobros a compañías', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucDescobrosCia</PAR>', 10, 1),
  (76, NULL, 5, 8, 'Devolución de recibos a compañías', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucDevolucionesACias</PAR>', 11, 1),
  (77, NULL, 5, 8, 'Liquidaciones a compañías', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucLiquidacionesCompannias</PAR>', 12, 1),
  (78, NULL, 5, 8, 'Pago de liquidaciones a compañías', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucPagosLiquidacionesCias</PAR>', 13, 1),
  (79, NULL, 5, 8, 'Transferencia de extornos', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucGeneraTransferenciaExtornos</PAR>', 14, 1),
  (80, NULL, 5, 8, 'Contabilizar recibos con pago en agente', '<CLASE>ProcesosYListados</CLASE><SUB>EstableceFechaPagoRecibosAG</SUB>', 15, 1),
  (81, NULL, 6, 8, 'Liquidación a agentes', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucLiquidacionAAgentes</PAR>', 1, 1),
  (82, NULL, 6, 8, 'Liquidación a agentes (agrario)', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucLiquidacionAAgentesAgrario</PAR>', 2, 1),
  (83, NULL, 6, 8, 'Liquidaciones de agentes', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucLiquidacionesAgentes</PAR>', 3, 1),
  (84, NULL, 6, 8, 'Liquidaciones agrario', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucLiquidacionesAAgentesAgrario</PAR>', 4, 1),
  (85, NULL, 6, 8, 'Recálculo de comisiones', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucRecalculaComisionAgentes</PAR>', 5, 1),
  (86, NULL, 7, 20, 'Siniestros S.G.', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucSiniestros</PAR>', 1, 1),
  (87, NULL, 7, 20, 'Siniestros EIAC', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucSiniestrosEiac</PAR>', 2, 1),
  (88, NULL, 8, 17, 'Pólizas agrarias', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucPolizasAgrario</PAR>', 1, 1),
  (89, NULL, 8, 17, 'Comisiones de pólizas', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucComisionesPolizas</PAR>', 2, 1),
  (90, NULL, 8, 17, 'Informe agrario', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucInformeAgrario</PAR>', 3, 1),
  (91, NULL, 8, 17, 'Pólizas por plan', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucListadoPolAgrAgePlan</PAR>', 4, 1),
  (92, NULL, 8, 17, 'Cartera agraria', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucCarteraAgr</PAR>', 5, 1),
  (93, NULL, 8, 17, 'Pólizas por agente', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucListadoPolAgrAge</PAR>', 6, 1),
  (94, NULL, 9, 8, 'Ejercicios contables', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucEjerciciosContables</PAR>', 1, 1),
  (95, NULL, 9, 8, 'Plan de cuentas', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucCuentas</PAR>', 2, 1),
  (96, NULL, 9, 8, 'Diarios', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucDiarios</PAR>', 3, 1),
  (97, NULL, 9, 8, 'Apuntes', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucApuntes</PAR>', 4, 1),
  (98, NULL, 9, 8, 'Asientos modelo', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucAsientosModelos</PAR>', 5, 1),
  (99, NULL, 9, 8, 'Conceptos de apuntes', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucConceptosApuntes</PAR>', 6, 1),
  (100, NULL, 9, 8, 'Balance de sumas y saldos', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucBalanceSumasYSaldos</PAR><OPAR>3</OPAR>', 7, 1),
  (101, NULL, 9, 8, 'Informes contables', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucInformesContables</PAR>', 8, 1),
  (102, NULL, 9, 8, 'Extractos bancarios', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucExtractosBancarios</PAR>', 9, 1),
  (103, NULL, 9, 3, 'Cajas', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucCajas</PAR>', 10, 1),
  (104, NULL, 9, 3, 'Movimientos de caja', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucMovimientosCaja</PAR>', 11, 1),
  (105, NULL, 9, 3, 'Facturas de proveedores', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucFacturasRecibidas</PAR>', 12, 1),
  (106, NULL, 9, 3, 'Liquidaciones de viajes', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucLiquidacionesViajes</PAR>', 13, 1),
  (107, NULL, 10, 19, 'Estadísticas DGS', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucEstadisticasDGS</PAR>', 1, 1),
  (108, NULL, 10, 19, 'Declaración anual de corredores', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucEstadisticasDGSXML</PAR>', 2, 1),
  (109, NULL, 11, 8, 'Producción por agentes', '<CLASE>ProcesosYListados</CLASE><SUB>GeneraExcelProduccionEFAgentes</SUB>', 1, 1),
  (110, NULL, 11, 8, 'Producción red propia', '<CLASE>ProcesosYListados</CLASE><SUB>GeneraExcelProduccionEFSeltefen</SUB>', 2, 1),
  (111, NULL, 11, 8, 'Producción por compañías', '<CLASE>ProcesosYListados</CLASE><SUB>GeneraExcelProduccionEFCompanias</SUB>', 3, 1),
  (112, NULL, 11, 8, 'Sobrecomisiones', '<CLASE>ProcesosYListados</CLASE><SUB>ListadoSobrecomisionesEF</SUB>', 4, 1),
  (113, NULL, 11, 8, 'Liquidado a agentes por trimestre', '<CLASE>ProcesosYListados</CLASE><SUB>GeneraExcelLiquidadoAgentesEF</SUB>', 5, 1),
  (114, NULL, 11, 8, 'Cuadro de mando', '<CLASE>ProcesosYListados</CLASE><SUB>GeneraExcelCMI</SUB>', 6, 1),
  (115, NULL, 11, 8, 'Exportación de recibos a PowerBI', '<CLASE>ProcesosYListados</CLASE><SUB>GeneraListadoRecibosPowerBI</SUB>', 7, 1),
  (116, NULL, 11, 8, 'Exportación de pólizas a PowerBI', '<CLASE>ProcesosYListados</CLASE><SUB>GeneraListadoPolizasPowerBI</SUB>', 8, 1),
  (117, NULL, 11, 19, 'Pólizas sin recibo en vigor', '<CLASE>ProcesosYListados</CLASE><SUB>GeneraExcelPolizasAltaSinReciboEnVigor</SUB>', 9, 1),
  (118, NULL, 11, 19, 'Pólizas duplicadas (no auto)', '<CLASE>ProcesosYListados</CLASE><SUB>GeneraExcelPolizasNoAutoDuplicadas</SUB>', 10, 1),
  (119, NULL, 11, 19, 'Pólizas con matrícula duplicada', '<CLASE>ProcesosYListados</CLASE><SUB>GeneraExcelPolizasMatriculaDuplicada</SUB>', 11, 1),
  (120, NULL, 11, 19, 'Recibos de baja por suplemento', '<CLASE>ProcesosYListados</CLASE><SUB>GeneraExcelRecibosUltimaBajaSupl</SUB>', 12, 1),
  (121, NULL, 11, 19, 'Pólizas de baja por suplemento', '<CLASE>ProcesosYListados</CLASE><SUB>GeneraExcelPolizasBajaSupl</SUB>', 13, 1),
  (122, 1, NULL, NULL, 'Salir', '', 12, 1),
  (123, NULL, 122, NULL, 'Salir del programa', '<CLASE>FuncionesDinamicas</CLASE><SUB>Salir</SUB>', 1, 1),
  (124, NULL, 11, 8, 'Cartera perdida', '<CLASE>ProcesosYListados</CLASE><SUB>GeneraExcelCarteraPerdidaEF</SUB>', 14, 1),
  (125, NULL, 11, 8, 'Cartera perdida entre fechas', '<CLASE>ProcesosYListados</CLASE><SUB>GeneraExcelCarteraPerdidaEFAnt</SUB>', 15, 1),
  (126, NULL, 9, 8, 'Conciliación bancaria', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucConciliacionBancaria</PAR>', 14, 1),
  (127, NULL, 9, 8, 'Balance de sumas y saldos (cuentas)', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucBalanceSumasYSaldos</PAR><OPAR>8</OPAR>', 7, 1);

-- Autonomous communities with their DGS code (ValorNumerico1), and Spain's provinces by postal-code prefix (DGS returns, addresses).
INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.V1, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'CCAA.01' AS Codigo, 'Andalucía' AS Descripcion, 1 AS V1
  UNION ALL SELECT 'CCAA.02', 'Aragón', 2
  UNION ALL SELECT 'CCAA.03', 'Principado de Asturias', 3
  UNION ALL SELECT 'CCAA.04', 'Illes Balears', 4
  UNION ALL SELECT 'CCAA.05', 'Canarias', 5
  UNION ALL SELECT 'CCAA.06', 'Cantabria', 6
  UNION ALL SELECT 'CCAA.07', 'Castilla y León', 7
  UNION ALL SELECT 'CCAA.08', 'Castilla-La Mancha', 8
  UNION ALL SELECT 'CCAA.09', 'Cataluña', 9
  UNION ALL SELECT 'CCAA.10', 'Comunitat Valenciana', 10
  UNION ALL SELECT 'CCAA.11', 'Extremadura', 11
  UNION ALL SELECT 'CCAA.12', 'Galicia', 12
  UNION ALL SELECT 'CCAA.13', 'Comunidad de Madrid', 13
  UNION ALL SELECT 'CCAA.14', 'Región de Murcia', 14
  UNION ALL SELECT 'CCAA.15', 'Comunidad Foral de Navarra', 15
  UNION ALL SELECT 'CCAA.16', 'País Vasco', 16
  UNION ALL SELECT 'CCAA.17', 'La Rioja', 17
  UNION ALL SELECT 'CCAA.18', 'Ceuta', 18
  UNION ALL SELECT 'CCAA.19', 'Melilla', 19) x JOIN gruposenumeraciones g ON g.Grupo = 'CCAA';
INSERT INTO provincias (CodigoProvincia, Nombre, ComunidadAutonoma, idCCAA)
SELECT x.CodigoProvincia, x.Nombre, e.Descripcion, e.idEnumeracion
FROM (SELECT '01' AS CodigoProvincia, 'Araba/Álava' AS Nombre, 'CCAA.16' AS CCAA
  UNION ALL SELECT '02', 'Albacete', 'CCAA.08'
  UNION ALL SELECT '03', 'Alicante/Alacant', 'CCAA.10'
  UNION ALL SELECT '04', 'Almería', 'CCAA.01'
  UNION ALL SELECT '05', 'Ávila', 'CCAA.07'
  UNION ALL SELECT '06', 'Badajoz', 'CCAA.11'
  UNION ALL SELECT '07', 'Illes Balears', 'CCAA.04'
  UNION ALL SELECT '08', 'Barcelona', 'CCAA.09'
  UNION ALL SELECT '09', 'Burgos', 'CCAA.07'
  UNION ALL SELECT '10', 'Cáceres', 'CCAA.11'
  UNION ALL SELECT '11', 'Cádiz', 'CCAA.01'
  UNION ALL SELECT '12', 'Castellón/Castelló', 'CCAA.10'
  UNION ALL SELECT '13', 'Ciudad Real', 'CCAA.08'
  UNION ALL SELECT '14', 'Córdoba', 'CCAA.01'
  UNION ALL SELECT '15', 'A Coruña', 'CCAA.12'
  UNION ALL SELECT '16', 'Cuenca', 'CCAA.08'
  UNION ALL SELECT '17', 'Girona', 'CCAA.09'
  UNION ALL SELECT '18', 'Granada', 'CCAA.01'
  UNION ALL SELECT '19', 'Guadalajara', 'CCAA.08'
  UNION ALL SELECT '20', 'Gipuzkoa', 'CCAA.16'
  UNION ALL SELECT '21', 'Huelva', 'CCAA.01'
  UNION ALL SELECT '22', 'Huesca', 'CCAA.02'
  UNION ALL SELECT '23', 'Jaén', 'CCAA.01'
  UNION ALL SELECT '24', 'León', 'CCAA.07'
  UNION ALL SELECT '25', 'Lleida', 'CCAA.09'
  UNION ALL SELECT '26', 'La Rioja', 'CCAA.17'
  UNION ALL SELECT '27', 'Lugo', 'CCAA.12'
  UNION ALL SELECT '28', 'Madrid', 'CCAA.13'
  UNION ALL SELECT '29', 'Málaga', 'CCAA.01'
  UNION ALL SELECT '30', 'Murcia', 'CCAA.14'
  UNION ALL SELECT '31', 'Navarra', 'CCAA.15'
  UNION ALL SELECT '32', 'Ourense', 'CCAA.12'
  UNION ALL SELECT '33', 'Asturias', 'CCAA.03'
  UNION ALL SELECT '34', 'Palencia', 'CCAA.07'
  UNION ALL SELECT '35', 'Las Palmas', 'CCAA.05'
  UNION ALL SELECT '36', 'Pontevedra', 'CCAA.12'
  UNION ALL SELECT '37', 'Salamanca', 'CCAA.07'
  UNION ALL SELECT '38', 'Santa Cruz de Tenerife', 'CCAA.05'
  UNION ALL SELECT '39', 'Cantabria', 'CCAA.06'
  UNION ALL SELECT '40', 'Segovia', 'CCAA.07'
  UNION ALL SELECT '41', 'Sevilla', 'CCAA.01'
  UNION ALL SELECT '42', 'Soria', 'CCAA.07'
  UNION ALL SELECT '43', 'Tarragona', 'CCAA.09'
  UNION ALL SELECT '44', 'Teruel', 'CCAA.02'
  UNION ALL SELECT '45', 'Toledo', 'CCAA.08'
  UNION ALL SELECT '46', 'Valencia/València', 'CCAA.10'
  UNION ALL SELECT '47', 'Valladolid', 'CCAA.07'
  UNION ALL SELECT '48', 'Bizkaia', 'CCAA.16'
  UNION ALL SELECT '49', 'Zamora', 'CCAA.07'
  UNION ALL SELECT '50', 'Zaragoza', 'CCAA.02'
  UNION ALL SELECT '51', 'Ceuta', 'CCAA.18'
  UNION ALL SELECT '52', 'Melilla', 'CCAA.19') x JOIN enumeraciones e ON e.Codigo = x.CCAA;

-- Branches and agent the screens take by code: the auto branch 1 (clients without an auto policy), 9999 and agent 3
-- for policies whose branch or agent is still to be set (ucCorreccionPolizas, ucRamosDGS "Solo pendientes"), and the
-- SME branches 3-3, 3-3-1 and 3-3-2 (ucPolizasSG action 6).
INSERT INTO ramos (Codigo, Descripcion, CodigoYDescripcion, idFamilia, idFamiliaDGS)
SELECT '1', 'Automóviles', '1 - Automóviles', f.idEnumeracion, d.idEnumeracion FROM enumeraciones f, enumeraciones d WHERE f.Codigo = 'FAMRAM.AU' AND d.Codigo = 'FAMDGS.18';
INSERT INTO ramos (Codigo, Descripcion, CodigoYDescripcion) VALUES ('9999', 'Ramo pendiente de asignar', '9999 - Ramo pendiente de asignar'),
  ('3-3', 'Pymes (configurar)', '3-3 - Pymes (configurar)'), ('3-3-1', 'Pymes 1 (configurar)', '3-3-1 - Pymes 1 (configurar)'), ('3-3-2', 'Pymes 2 (configurar)', '3-3-2 - Pymes 2 (configurar)');
-- A policy's save reads its branch's family (ucPolizaSG.AntesGuardar): these are of the family Diversos.
UPDATE ramos SET idFamilia = (SELECT idEnumeracion FROM enumeraciones WHERE Codigo = 'FAMRAM.DI') WHERE Codigo IN ('9999', '3-3', '3-3-1', '3-3-2');
-- Agent 3 has a tax ID, as the agent screen requires of every agent (the brokers' annual return reads the first character of every active
-- agent's): a person's NIF, so that it is no external collaborator. Its limit is 0, as the agent screen starts an agent
-- (the commission recalculation reads it for the receipts of its provisional policies).
INSERT INTO agentes (Codigo, Nombre, CIF, LimiteCondicionesGenerales, ComisionMayorLimiteCartera, ComisionMayorLimiteEmision, ComisionMenorIgualLimiteCartera, ComisionMenorIgualLimiteEmision, SinAcreditacion)
VALUES ('3', 'Agente pendiente de asignar', '00000000T', 0, 0, 0, 0, 0, 0);
-- The broker's own offices, agents 1 (Sevilla) and 2 (Antequera, the declarant), that the DGS returns take by
-- code as the own network; their tax ID and address are the owner's to enter.
INSERT INTO agentes (Codigo, Nombre, ComisionMayorLimiteCartera, ComisionMayorLimiteEmision, ComisionMenorIgualLimiteCartera, ComisionMenorIgualLimiteEmision, SinAcreditacion)
VALUES ('1', 'Oficina de Sevilla', 0, 0, 0, 0, 0), ('2', 'Oficina de Antequera', 0, 0, 0, 0, 0);
-- The insurers the jobs take by code: Zurich (0013: its 2020 bonus workbook, its documents service) and Patria Hispania (0037: its receipts file).
INSERT INTO companias (Codigo, Nombre, CodigoNombre, FechaAlta, FormaLiquidacion, LimiteRemesa)
VALUES ('0013', 'Zurich', '0013 - Zurich', CURDATE(), 0, 0), ('0037', 'Patria Hispania', '0037 - Patria Hispania', CURDATE(), 0, 0);

-- Claim actions the claim screen records itself: the claim's opening, closing and reopening, with the insurer (a
-- claim's action rows are checked by their recipient, ucSiniestro.tvGestiones_ValidateRow).
INSERT INTO tiposgestionsiniestros (Codigo, Descripcion, TienePlantilla, idClase, idDestinatario)
SELECT x.Codigo, x.Descripcion, 0, e.idEnumeracion, d.idEnumeracion
FROM (SELECT 'FESTRO' AS Codigo, 'Alta del siniestro' AS Descripcion
  UNION ALL SELECT 'FIN', 'Cierre del siniestro'
  UNION ALL SELECT 'REAPERTURA', 'Reapertura del siniestro') x JOIN enumeraciones e ON e.Codigo = 'TGS-CLASE.NOTA'
JOIN enumeraciones d ON d.Codigo = 'TGS-DEST.compania';

-- Templates the jobs print or fill, in their plainest form. Reports: a plain layout (ficheros.Fichero, UTF-8 text): the
-- report's name, then the parameter Fecha the program fills in. Letters (mail merge, plantillas.Plantilla): their heading.
-- Workbooks: an xlsx with the sheets the job fills.
INSERT INTO ficheros (idTipo, NombreFichero, Descripcion, Fecha, Fichero)
SELECT e.idEnumeracion, CONCAT(x.Codigo, '.txt'), x.Descripcion, NOW(), CONCAT(x.Descripcion, CHAR(10), 'Parametro: Fecha')
FROM (SELECT 'FACTURASIVA' AS Codigo, 'Factura de liquidación a agente' AS Descripcion
  UNION ALL SELECT 'FACTURACIVA', 'Factura de liquidación a agente con IVA'
  UNION ALL SELECT 'LIQ.CIAS', 'Autorización de pagos a compañías'
  UNION ALL SELECT 'PAG.EXTORNOS', 'Transferencia de extornos'
  UNION ALL SELECT 'CARSEGGER2', 'Cartilla de seguros'
  UNION ALL SELECT 'GUIVICRES18', 'Informe agrario'
  UNION ALL SELECT 'GUIVICRES18_2', 'Informe agrario por línea'
  UNION ALL SELECT 'ETI8X3', 'Etiquetas 8x3'
  UNION ALL SELECT 'DIFSUPLPOL', 'Diferencias entre suplementos'
  UNION ALL SELECT 'IMPREPOLGEN', 'Impresos genéricos de pólizas'
  UNION ALL SELECT 'RECIBO', 'Recibo de caja'
  UNION ALL SELECT 'CONTA.DIACUEN', 'Diario de cuentas') x JOIN enumeraciones e ON e.Codigo = 'TIPFIC.PLANTILLA';
INSERT INTO ficheros (idTipo, NombreFichero, Descripcion, Fecha, Fichero)
SELECT e.idEnumeracion, CONCAT(x.Codigo, '.xlsx'), x.Descripcion, NOW(), x.Fichero
FROM (SELECT 'ESTDGS' AS Codigo, 'Estadísticas DGS' AS Descripcion, X'504B030414000000080000002100672EF7291C010000C7040000130000005B436F6E74656E745F54797065735D2E786D6CCD94C96EC23010865FC5F21561035D545549387439B63DD007983A93C4C29B3C86C2DBD709A8878A522151899365CFBF7CF6C1C57C630D5B6324ED5DC9A762C2193AE56BEDDA92BF2F9EC7779C51025783F10E4BBE45E2F3AA586C0312CB5E4725EF520AF75292EAD002091FD0E549E3A38594B7B19501D4125A94B3C9E4562AEF12BA344E7D06AF8A476C6065127BDAE4E31D4744439C3DEC847D57C92104A315A43C976B57FF6819EF1B44760E1AEA74A051167079B0A19FFC5EB0F7BDE68789BA46F60631BD80CD2AB931F2D3C7E587F74B713CE400A56F1AADB0F66A65B345508808357588C91A31ACC28276A3E3FD94B606E9DCED43E81FCDFDCD0703C961999E19E23BFF448ED985705C5D08C7F58570DCFC37871C3EA2EA0B504B03041400000008000000210098DAEB8BAE000000270100000B0000005F72656C732F2E72656C738DCFC10E82300C06E057597A978107630C838B31E16AF001E6560601D6659B0A6FEF8E623C786CFAF7FBD3B25EE6893DD18781AC8022CB81A155A4076B04DCDACBEE082C4469B59CC8A2801503D45579C549C67412FAC105960C1B04F431BA13E741F538CB9091439B361DF959C6347AC39D54A334C8F7797EE0FED380ADC91A2DC037BA00D6AE0EFFB1A9EB068567528F196DFC51F19548B2F406A38065E22FF2E39D68CC120ABC2AF9E6C1EA0D504B030414000000080000002100E551266408010000ED0100000F000000786C2F776F726B626F6F6B2E786D6C8D91DD6AC23014C75F25E47E49AD3A46B195E03610AC9559BDCFDA531B6C9292645F0FB18B3D932FB6A813B20DC6AE72C2F9FFFEE76B327D951D7A06638556291E9008235095AE85DAA57853DE5FDD60641D5735EFB48214BF81C5D36CF2A2CDFE51EB3DF2B8B2296E9DEB134A6DD582E496E81E94CF34DA48EEFCD7ECA8ED0DF0DAB6004E76348EA26B2AB950F8EC9098FF78E8A61115DCEAEA4982726713031D77BE79DB8ADEE26C72AA60BF5EA4B8F44D6F8BC526BF5BA2B228D9C2CF734CCD6B3F2E4626113E30F37A80E9776856E42B76F838BCB335DA9292045C1C70F15FDC92AC426E1870C39FDC03CB8B75201E05E2D1AF2233C258683D0ED4E3A39A5E16412FB7CA3E01504B030414000000080000002100C2BA0E12E0000000DB0300001A000000786C2F5F72656C732F776F726B626F6F6B2E786D6C2E72656C73BDD34B6BC3300C07F0AF62745F94A40FC6A8DBCB18F45ADA0F601CE54113DB58DA23DFBEA66365851276183909C9F8AFDF459BDDD7D0AB0F8ADC79A7A1C87250E4ACAF3AD768381DDF9E9E41B1185799DE3BD23012C36EBB39506F247DE1B60BAC5286630DAD48784164DBD26038F3815C7AA97D1C8CA43636188C3D9B86B0CCF335C6DF19709FA9F69586B8AF0A50C731D05FB27D5D77965EBD7D1FC8C98315F8E9E3995B2249A12636241A6E23C66B29B2940AF81853CE8C29A7308B99318B29CC7266CC720AB39A19B39AC2ACFF13C332F6E9FE6E92EFFE673DDE1DE5F602504B030414000000080000002100AF63C2BC42010000B50200000D000000786C2F7374796C65732E786D6CA592C16AC3300C865FC5F8BEBA2D6C8C91A4874161975DDAC1AE6EA224065B0EB65A9A3DFDE438ED5A18ECB093A4DFD227C976B1393B2B4E10A2F158CAD562290560ED1B835D293FF6DB87672922696CB4F508A51C21CA4D55441A2DEC7A00120CC058CA9E6878512AD63D381D177E00E493D607A789C3D0A93804D04D4C45CEAAF572F9A49C3628ABA2F54851D4FE88C433CC0237F912276D5959495515A81DE4F8555B730826892A674E26729DB1F60A5ACB2C54C5A08920E0960331FBFB71E06D9077CA9829EF8FEC2EE871B57EBC29980CF73DF8D0F01DDEAE90A5AAB0D0121704D3F5C9921F543A24F28E9DC6E8CEA3B60979A9981DC6D660ED2EDDF4677BC73EB7028F6EEBE8AD2925BF58DAFEE2F240B39B313948FC5B5A66FF1B2BCEED3DFF8A9E1ADDD1AFAA482F59CAF7F435EC0F421C8EC692C15F0666A6FAF971D537504B030414000000080000002100AF4B6F54BA000000F100000018000000786C2F776F726B7368656574732F7368656574312E786D6C4D8EC14E03310C447F25F29D7ACB012194A4AA447B2AF4C0967BB46BBA111B67155B14FE1EB707C4C196FD46331ABFF92EB3FBA226B97280F5AA03473CD431F339C0A9DFDF3D82134D3CA6B93205F821814DF497DA3E652252677E960093EAF28428C34425C9AA2EC4A67CD45692DADBCE284BA334DE4C65C6FBAE7BC0923243F437F69C3445DFEAC535EB6174B81EDB35380D9079CE4C6FDA8C67895EE3FBF1707AD9BDBAFED86F0F1E357ABC0A38D85888ED7FA9F85737FE02504B030414000000080000002100F5FD0E0ECF000000FF00000018000000786C2F776F726B7368656574732F7368656574322E786D6C4D8ECF4EC3300CC65F25F2090E2C1D0784A62453C59FD34627ADE31EB5668D689C2AB6183C04873DD35E6CD90E88832DFB677FF66796DF71545F983924B2309F55A090BAD407DA5BD8B5AF778FA0583CF57E4C84167E9061E9CC21E54F1E1045153DB18541645A68CDDD80D1F32C4D4865F29172F452DABCD73C65F4FD5514477D5F550F3AFA40E0CC953D7BF1CEE47450B9F828B4BB14F51C9458083406C2ADE4C2033B23EEA9596FEAD3F1F45B6FD5CD7BB3DAAD5FDE54DBB4F5EAD66871465FD67457A29C2CF9DF0FFD67DE9D01504B03041400000008000000210069D04802D40000000301000018000000786C2F776F726B7368656574732F7368656574332E786D6C4D8FCD4EC3300CC75F25F2090E5BBA1D104249A6AADB240EFB10A3BB47AD59A3354E95580C1E8203E291FA62643B200EB6EC9FFDF7875A7CF85EBC634C2E9086D9B40081D484D6D14943FDBA9E3C82486CA9B57D20D4F0890916465D423CA70E9145D653D2D0310F4F52A6A6436FD3340C48B9F216A2B79CD37892698868DB9BC8F7725E140FD25B4760D48D2D2D5BA362B88898EFC8B4B906E50C046B70D43BC203C7CC5D328A4DB5DBECCBF17BFC2A0FE26E5BAF8EA5D8BFEC9675553D8F3FDB7B25D928796D954DB63C36FB7F7BE4DF03E617504B0304140000000800000021005D96AFEBB1000000E900000018000000786C2F776F726B7368656574732F7368656574342E786D6C4D8EC16A02410C865F65C85DB3F62022332382F42605AD0F30EC46777027B34C426DDFBED143E92121F9C2177EBFFB2E93FBA226B97280D5B20347DCD721F32DC0E5F37DB101279A784853650AF04302BBE81FB5DD652452673E4B805175DE224A3F5249B2AC33B15DAEB595A4B6B61BCADC280D2FA94CF8D6756B2C293344FF6287A429FA561FAE590EA3FD73D8AFC06980CC53663A6B339E257A8DA7FDF1E3EC51A3C727C0DECA64EBFFBEE15FCCF80B504B0304140000000800000021006F78CA0AC7000000FA00000018000000786C2F776F726B7368656574732F7368656574352E786D6C4D8EC16EC2300C865F25F21D527698269404552B9376000EA50F10B58646344E155B633CC71E692FB6C061E260CBFEECFFD76F36DF71525F983924B2B05A56A090FA34043A5BE88E1F8B37502C9E063F25420B3764D838734DF9C223A2A8A227B6308ACC6BADB91F317A5EA619A95C4E29472F65CD67CD73463F3C4471D22F55F5AAA30F04CE3C58E3C53B93D355E592A3D0FE3ED42B506221D014085BC985077646DCFB61D7ED3F9BBAD9B6AAEE8EBF3FFBC3AE6E8D1667F4FD43F7A58A5BE94FF6FA3FB7FB03504B0102140314000000080000002100672EF7291C010000C70400001300000000000000000000008001000000005B436F6E74656E745F54797065735D2E786D6C504B010214031400000008000000210098DAEB8BAE000000270100000B000000000000000000000080014D0100005F72656C732F2E72656C73504B0102140314000000080000002100E551266408010000ED0100000F0000000000000000000000800124020000786C2F776F726B626F6F6B2E786D6C504B0102140314000000080000002100C2BA0E12E0000000DB0300001A0000000000000000000000800159030000786C2F5F72656C732F776F726B626F6F6B2E786D6C2E72656C73504B0102140314000000080000002100AF63C2BC42010000B50200000D0000000000000000000000800171040000786C2F7374796C65732E786D6C504B0102140314000000080000002100AF4B6F54BA000000F10000001800000000000000000000008001DE050000786C2F776F726B7368656574732F7368656574312E786D6C504B0102140314000000080000002100F5FD0E0ECF000000FF0000001800000000000000000000008001CE060000786C2F776F726B7368656574732F7368656574322E786D6C504B010214031400000008000000210069D04802D4000000030100001800000000000000000000008001D3070000786C2F776F726B7368656574732F7368656574332E786D6C504B01021403140000000800000021005D96AFEBB1000000E90000001800000000000000000000008001DD080000786C2F776F726B7368656574732F7368656574342E786D6C504B01021403140000000800000021006F78CA0AC7000000FA0000001800000000000000000000008001C4090000786C2F776F726B7368656574732F7368656574352E786D6C504B0506000000000A000A0098020000C10A00000000' AS Fichero
  UNION ALL SELECT 'CMI', 'Cuadro de mando', X'504B0304140000000800000021005AA7664215010000B7030000130000005B436F6E74656E745F54797065735D2E786D6CCD93CD4A033114855F25645B9AB41544A4335DF8B35417F501AE993B33A1F92337AD9DB737931617522B42055721B9E79CEF2490E56A6F0DDB6124ED5DC5E762C6193AE51BEDBA8ABFAE1FA7379C5102D780F10E2B3E20F155BD5C0F018965AFA38AF729855B2949F56881840FE8F2A4F5D142CADBD8C9006A031DCAC56C762D9577095D9AA63183D7CB7B6C616B127BD8E7E3438F888638BB3B084756C52104A315A43C973BD77CA14C8F04919D4543BD0E34C9022E4F12C6C9F780A3EF393F4CD40DB21788E9096C56C9BD91EF3E6EDEBCDF88F321275AFAB6D50A1BAFB6365B048588D0508F98AC11651516B49B9CE7531A0CD2A5E925F407F278F362205996F9854B7CE6FFB2C7E29FF4B8FAEB1EB27CBCFA03504B03041400000008000000210098DAEB8BAE000000270100000B0000005F72656C732F2E72656C738DCFC10E82300C06E057597A978107630C838B31E16AF001E6560601D6659B0A6FEF8E623C786CFAF7FBD3B25EE6893DD18781AC8022CB81A155A4076B04DCDACBEE082C4469B59CC8A2801503D45579C549C67412FAC105960C1B04F431BA13E741F538CB9091439B361DF959C6347AC39D54A334C8F7797EE0FED380ADC91A2DC037BA00D6AE0EFFB1A9EB068567528F196DFC51F19548B2F406A38065E22FF2E39D68CC120ABC2AF9E6C1EA0D504B030414000000080000002100766C75ACDE000000760100000F000000786C2F776F726B626F6F6B2E786D6C8D904D4FC3300C86FF4AE43B4BD74908556D27B681540934C4C7855B68DC355A635771F8FAF7648C49851327DBF1E337AF5D2E3FFCA0DE308863AA603ECB4021B56C1DED2A787ABC3EBB0025D19035031356F08902CBBA7CE7B07F61DEAB344E52411FE358682D6D8FDEC88C47A4D4E93878135319765AC680C64A8F18FDA0F32C3BD7DE3882A34211FEA3C15DE75ADC70FBEA91E25124E06062322FBD1B05EAF2FB07F9898A8C4FA6D7B74DDAE2F0D0D8B424A850B89484C6CE41FF46EFAFD6CD6AFB30C1F3099EFFC5EFB637CDF3E5145F4CF0C501D72747FA74B4FA0B504B0304140000000800000021003A8DEA6DD3000000C10200001A000000786C2F5F72656C732F776F726B626F6F6B2E786D6C2E72656C73BD92CF8A02310C875FA5E4BE9399719145AC5E44F02AFA00A593F983336D69B2EBCEDB5B146505110F8BA7F04BC897EF90F9F277E8D50F45EEBCD35064392872D6579D6B34EC77EB8F2F502CC655A6F78E348CC4B05CCCB7D41B492BDC7681556238D6D08A841922DB9606C3990FE4D2A4F6713092626C30187B300D6199E7538C7F1970CF549B4A43DC5405A8DD18E815B6AFEBCED2CADBEF819C3C3881471F0FDC1249829AD89068B8B518CFA5C81215F0B14CF96699F299CCE4CD329367329FFF29C332F6E9CB6E26977C3D8F77AFB73801504B030414000000080000002100AF63C2BC42010000B50200000D000000786C2F7374796C65732E786D6CA592C16AC3300C865FC5F8BEBA2D6C8C91A4874161975DDAC1AE6EA224065B0EB65A9A3DFDE438ED5A18ECB093A4DFD227C976B1393B2B4E10A2F158CAD562290560ED1B835D293FF6DB87672922696CB4F508A51C21CA4D55441A2DEC7A00120CC058CA9E6878512AD63D381D177E00E493D607A789C3D0A93804D04D4C45CEAAF572F9A49C3628ABA2F54851D4FE88C433CC0237F912276D5959495515A81DE4F8555B730826892A674E26729DB1F60A5ACB2C54C5A08920E0960331FBFB71E06D9077CA9829EF8FEC2EE871B57EBC29980CF73DF8D0F01DDEAE90A5AAB0D0121704D3F5C9921F543A24F28E9DC6E8CEA3B60979A9981DC6D660ED2EDDF4677BC73EB7028F6EEBE8AD2925BF58DAFEE2F240B39B313948FC5B5A66FF1B2BCEED3DFF8A9E1ADDD1AFAA482F59CAF7F435EC0F421C8EC692C15F0666A6FAF971D537504B0304140000000800000021008878EF81BB000000F300000018000000786C2F776F726B7368656574732F7368656574312E786D6C4D8EC14E03310C447F25F29D7ACB012194A45AB170834A403F20DA75BB111B67155B14FE1EB707C4C196FD46331ABFFB2E8BFBA226B97280EDA603473CD629F329C0E1E3F9E61E9C68E2292D9529C00F09ECA23FD7F62933913AF3B3049855D7074419672A4936752536E5585B496A6F3BA1AC8DD2743595056FBBEE0E4BCA0CD15FD9903445DFEAD935EB6174BC1CFD169C06C8BC64A6776DC6B344AFF1F1D00F6F7B373CB997FE75D87BD4E8F122E1686331B6FFE5E25FE1F80B504B03041400000008000000210040683B33B4000000EB00000018000000786C2F776F726B7368656574732F7368656574322E786D6C4D8E4D6A03310C46AF62B44F34E9A284603BF417BA0A34C901CC8C9A311DCB832592F6F655B2285948484F3CF1F9ED4F99DC999AE4CA0156CB0E1C715F87CCA700C7C3FB620D4E34F190A6CA14E09704B6D15F6AFB9691489DF92C0146D5798328FD4825C9B2CEC476F9AAAD24B5B59D50E64669B84965C287AE7BC4923243F437F69A3445DFEAC535CB61B4BF0E4F2B701A20F39499F6DA8C67895EE3E7DBCBC7F36EEF51A3C72BC2DECA74EB77FFF03F68FC03504B03041400000008000000210035A6DE9FBA000000EC00000018000000786C2F776F726B7368656574732F7368656574332E786D6C4D8E416A03310C45AF62B46F34E9A284623B044A20D04521EDA63B33A3664CC6F260892639478ED48B55C9A27421213DF1C4F7EB7399DC3735C995032C171D38E2BE0E990F013EDEB70F2B70A289873455A600171258477FAAED2823913AF359028CAAF333A2F42395248B3A13DBE5ABB692D4D67640991BA5E12E95091FBBEE094BCA0CD1DFD94BD2147DAB27D72C87D1FE366C96E03440E62933EDB519CF12BDC6B79FEBEBEE73B3F7A8D1E38D616F65BEF57F0FF12F69FC05504B01021403140000000800000021005AA7664215010000B70300001300000000000000000000008001000000005B436F6E74656E745F54797065735D2E786D6C504B010214031400000008000000210098DAEB8BAE000000270100000B00000000000000000000008001460100005F72656C732F2E72656C73504B0102140314000000080000002100766C75ACDE000000760100000F000000000000000000000080011D020000786C2F776F726B626F6F6B2E786D6C504B01021403140000000800000021003A8DEA6DD3000000C10200001A0000000000000000000000800128030000786C2F5F72656C732F776F726B626F6F6B2E786D6C2E72656C73504B0102140314000000080000002100AF63C2BC42010000B50200000D0000000000000000000000800133040000786C2F7374796C65732E786D6C504B01021403140000000800000021008878EF81BB000000F30000001800000000000000000000008001A0050000786C2F776F726B7368656574732F7368656574312E786D6C504B010214031400000008000000210040683B33B4000000EB000000180000000000000000000000800191060000786C2F776F726B7368656574732F7368656574322E786D6C504B010214031400000008000000210035A6DE9FBA000000EC00000018000000000000000000000080017B070000786C2F776F726B7368656574732F7368656574332E786D6C504B050600000000080008000C0200006B0800000000'
  UNION ALL SELECT 'POLAGEPLA', 'Pólizas agrarias por plan', X'504B030414000000080000002100DA731C630B010000A7020000130000005B436F6E74656E745F54797065735D2E786D6CAD92CD4EC33010845FC5F2B58ADD72400825E9819F2370280FB0389BC48AFFE4754BF2F63869E1804AB9F464D93B33DFD872B91DAD61078CA4BDABF846AC3943A77CA35D57F1F7DD7371C71925700D18EFB0E21312DFD6E56E0A482C7B1D55BC4F29DC4B49AA470B247C409727AD8F1652DEC64E06500374286FD6EB5BA9BC4BE85291E60C5E978FD8C2DE24F634E6E3638F8886387B380A6756C52104A315A43C9707D7FCA2142782C8CE4543BD0EB4CA022ECF12E6C9DF8093EF353F4CD40DB23788E9056C56C9D1C84F1F870FEF077139E44C4BDFB65A61E3D5DE668BA010111AEA11933562598505ED5697F9942683746DFA12FA0F79BEF96220B92C9B2B97F8C9FFEE21978F567F01504B03041400000008000000210098DAEB8BAE000000270100000B0000005F72656C732F2E72656C738DCFC10E82300C06E057597A978107630C838B31E16AF001E6560601D6659B0A6FEF8E623C786CFAF7FBD3B25EE6893DD18781AC8022CB81A155A4076B04DCDACBEE082C4469B59CC8A2801503D45579C549C67412FAC105960C1B04F431BA13E741F538CB9091439B361DF959C6347AC39D54A334C8F7797EE0FED380ADC91A2DC037BA00D6AE0EFFB1A9EB068567528F196DFC51F19548B2F406A38065E22FF2E39D68CC120ABC2AF9E6C1EA0D504B0304140000000800000021000FFC0460C20000001C0100000F000000786C2F776F726B626F6F6B2E786D6C8D8FCB6AC33010457F45CCBE91934509C676088482A1D040DA4D76AA358E45AC1933A3BCFEBE6AD2ECBB9A17F7CCBDD5EA1A477346D1C054C37C568041EAD8073AD4F0F5F9F6B204A3C991772313D670438555535D588EDFCC4793E5A4350C294DA5B5DA0D189DCE7842CA979E25BA944739589D049DD70131C5D12E8AE2D54617081E8452FEC3E0BE0F1D6EB83B45A4F480088E2E65F33A8449A1A9EE1FF4AF1A72319BDE7EBCB7FBF52E27F95DB63E07052365C88DB47E0EB6A9EC53679FD19A1F504B030414000000080000002100AB212C6EC2000000A70100001A000000786C2F5F72656C732F776F726B626F6F6B2E786D6C2E72656C73AD90CD0A02310C845FA5E4EE66770F2262F5228257D10728DDEC0FEEB6A5893FFBF6164551F0E0C15398847C33CC62751D7A75A6C89D771A8A2C0745CEFAAA738D86C37E3399816231AE32BD77A4612486D572B1A3DE487AE1B60BAC12C3B1865624CC11D9B63418CE7C20972EB58F8391246383C1D8A36908CB3C9F627C67C027536D2B0D715B15A0F663A05FD8BEAE3B4B6B6F4F0339F96281171F8FDC1249829AD8906878AD18EFA3C81215F07B98F29F6158C63E75F94AF2D04F7BFC28787903504B030414000000080000002100AF63C2BC42010000B50200000D000000786C2F7374796C65732E786D6CA592C16AC3300C865FC5F8BEBA2D6C8C91A4874161975DDAC1AE6EA224065B0EB65A9A3DFDE438ED5A18ECB093A4DFD227C976B1393B2B4E10A2F158CAD562290560ED1B835D293FF6DB87672922696CB4F508A51C21CA4D55441A2DEC7A00120CC058CA9E6878512AD63D381D177E00E493D607A789C3D0A93804D04D4C45CEAAF572F9A49C3628ABA2F54851D4FE88C433CC0237F912276D5959495515A81DE4F8555B730826892A674E26729DB1F60A5ACB2C54C5A08920E0960331FBFB71E06D9077CA9829EF8FEC2EE871B57EBC29980CF73DF8D0F01DDEAE90A5AAB0D0121704D3F5C9921F543A24F28E9DC6E8CEA3B60979A9981DC6D660ED2EDDF4677BC73EB7028F6EEBE8AD2925BF58DAFEE2F240B39B313948FC5B5A66FF1B2BCEED3DFF8A9E1ADDD1AFAA482F59CAF7F435EC0F421C8EC692C15F0666A6FAF971D537504B0304140000000800000021001E049B72C3000000F500000018000000786C2F776F726B7368656574732F7368656574312E786D6C4D8E416A03310C45AF62B46F34E9A294623B0C944020B443D36EBA33336AC6742C0FB6689273F448B958942C4A1712D2FBFCCFB7AB639ACC0F951A333B582E1A30C47D1E22EF1D7CBCAFEF1EC154093C8429333938518595B7875CBEEB482446FD5C1D8C22F31362ED474AA12EF24CACCA572E2988BE658F752E14869B294D78DF340F984264F0F6C69E83046F4B3E98A23D94F6D7A35D82110791A7C8B493A23C566FC577E7DFEDE6B3DD99EEF5CD74DBF6C5A2788B57117B1D0DD2FD2F19FF2AFB0B504B0102140314000000080000002100DA731C630B010000A70200001300000000000000000000008001000000005B436F6E74656E745F54797065735D2E786D6C504B010214031400000008000000210098DAEB8BAE000000270100000B000000000000000000000080013C0100005F72656C732F2E72656C73504B01021403140000000800000021000FFC0460C20000001C0100000F0000000000000000000000800113020000786C2F776F726B626F6F6B2E786D6C504B0102140314000000080000002100AB212C6EC2000000A70100001A0000000000000000000000800102030000786C2F5F72656C732F776F726B626F6F6B2E786D6C2E72656C73504B0102140314000000080000002100AF63C2BC42010000B50200000D00000000000000000000008001FC030000786C2F7374796C65732E786D6C504B01021403140000000800000021001E049B72C3000000F5000000180000000000000000000000800169050000786C2F776F726B7368656574732F7368656574312E786D6C504B0506000000000600060080010000620600000000'
  UNION ALL SELECT 'BALSIT', 'Balance de situación', X'504B030414000000080000002100DA731C630B010000A7020000130000005B436F6E74656E745F54797065735D2E786D6CAD92CD4EC33010845FC5F2B58ADD72400825E9819F2370280FB0389BC48AFFE4754BF2F63869E1804AB9F464D93B33DFD872B91DAD61078CA4BDABF846AC3943A77CA35D57F1F7DD7371C71925700D18EFB0E21312DFD6E56E0A482C7B1D55BC4F29DC4B49AA470B247C409727AD8F1652DEC64E06500374286FD6EB5BA9BC4BE85291E60C5E978FD8C2DE24F634E6E3638F8886387B380A6756C52104A315A43C9707D7FCA2142782C8CE4543BD0EB4CA022ECF12E6C9DF8093EF353F4CD40DB23788E9056C56C9D1C84F1F870FEF077139E44C4BDFB65A61E3D5DE668BA010111AEA11933562598505ED5697F9942683746DFA12FA0F79BEF96220B92C9B2B97F8C9FFEE21978F567F01504B03041400000008000000210098DAEB8BAE000000270100000B0000005F72656C732F2E72656C738DCFC10E82300C06E057597A978107630C838B31E16AF001E6560601D6659B0A6FEF8E623C786CFAF7FBD3B25EE6893DD18781AC8022CB81A155A4076B04DCDACBEE082C4469B59CC8A2801503D45579C549C67412FAC105960C1B04F431BA13E741F538CB9091439B361DF959C6347AC39D54A334C8F7797EE0FED380ADC91A2DC037BA00D6AE0EFFB1A9EB068567528F196DFC51F19548B2F406A38065E22FF2E39D68CC120ABC2AF9E6C1EA0D504B03041400000008000000210024B23075C10000001C0100000F000000786C2F776F726B626F6F6B2E786D6C8D8FCB6EC2400C457F65E47D99D00542511244794848A8ABF201D38C434664ECC81E5E7FDF29947D577EE91EDF5B2D6E713017140D4C354C270518A4967DA0630D87AFEDDB1C8C2647DE0D4C58C31D15164D7565397D339F4C9693D6D0A73496D66ADB63743AE111295F3A96E8521EE5687514745E7BC41407FB5E14331B5D2078124AF90F83BB2EB4B8E6F61C91D2132238B894CD6B1F4685A67A7CD0BF6AC8C56CFA63B95F7EAE3639C9EF72E77350305286DCC8CE4FC136957DE9EC2B5AF303504B030414000000080000002100AB212C6EC2000000A70100001A000000786C2F5F72656C732F776F726B626F6F6B2E786D6C2E72656C73AD90CD0A02310C845FA5E4EE66770F2262F5228257D10728DDEC0FEEB6A5893FFBF6164551F0E0C15398847C33CC62751D7A75A6C89D771A8A2C0745CEFAAA738D86C37E3399816231AE32BD77A4612486D572B1A3DE487AE1B60BAC12C3B1865624CC11D9B63418CE7C20972EB58F8391246383C1D8A36908CB3C9F627C67C027536D2B0D715B15A0F663A05FD8BEAE3B4B6B6F4F0339F96281171F8FDC1249829AD8906878AD18EFA3C81215F07B98F29F6158C63E75F94AF2D04F7BFC28787903504B030414000000080000002100AF63C2BC42010000B50200000D000000786C2F7374796C65732E786D6CA592C16AC3300C865FC5F8BEBA2D6C8C91A4874161975DDAC1AE6EA224065B0EB65A9A3DFDE438ED5A18ECB093A4DFD227C976B1393B2B4E10A2F158CAD562290560ED1B835D293FF6DB87672922696CB4F508A51C21CA4D55441A2DEC7A00120CC058CA9E6878512AD63D381D177E00E493D607A789C3D0A93804D04D4C45CEAAF572F9A49C3628ABA2F54851D4FE88C433CC0237F912276D5959495515A81DE4F8555B730826892A674E26729DB1F60A5ACB2C54C5A08920E0960331FBFB71E06D9077CA9829EF8FEC2EE871B57EBC29980CF73DF8D0F01DDEAE90A5AAB0D0121704D3F5C9921F543A24F28E9DC6E8CEA3B60979A9981DC6D660ED2EDDF4677BC73EB7028F6EEBE8AD2925BF58DAFEE2F240B39B313948FC5B5A66FF1B2BCEED3DFF8A9E1ADDD1AFAA482F59CAF7F435EC0F421C8EC692C15F0666A6FAF971D537504B030414000000080000002100D14D8BBC900100002804000018000000786C2F776F726B7368656574732F7368656574312E786D6C8D934B4EC3301086AF32F20A24C0E993162541A12D5224682B1A90589A64682D12BBB2CDF31A9C8003B0E208BD186E018304B15858B267ECEF1FCF233C7CA84AB843A5B9141169EC050450E4B2E0621E91F3EC78B747401B260A564A811179444D0EE3F05EAA1BBD403460DF0B1D918531CB034A75BEC08AE93DB944613DD75255CCD8A39A53BD54C88ACDA3AAA4CD20E8D28A7141E270631B32C3E250C97B50360E6BCDD79BA441C044848B920B9C1965ED5CC7A1898F9293643C18C17004B3343B4F06E9EA791C521387747D81E676599823361DB159434C06597A31F1205A0ED1AA41A4A29277BCE44FAC90B03557B74B09CD6D0FB2ED90ED1AE4E8816B632BC299FE22B67CC48E23766A8843BC2DA442876BEF8066A50DB8D8387CF0AE83776BE0196ACB56AB5706085C7C36D6B758E7FF62FB4E6CBF466C9A6467E9E9649C4E603CCA267009D364E6AF61CF417B35D0632ED83ADD395FBD09B85ABD689EB3AFF01BBE80FB8EDDAF6BB15C21FE9D7CF6E9F2093482EFB1083CD5B5AD72FDF10B54EC77EABD52F4C7305237E5F13B504B0102140314000000080000002100DA731C630B010000A70200001300000000000000000000008001000000005B436F6E74656E745F54797065735D2E786D6C504B010214031400000008000000210098DAEB8BAE000000270100000B000000000000000000000080013C0100005F72656C732F2E72656C73504B010214031400000008000000210024B23075C10000001C0100000F0000000000000000000000800113020000786C2F776F726B626F6F6B2E786D6C504B0102140314000000080000002100AB212C6EC2000000A70100001A0000000000000000000000800101030000786C2F5F72656C732F776F726B626F6F6B2E786D6C2E72656C73504B0102140314000000080000002100AF63C2BC42010000B50200000D00000000000000000000008001FB030000786C2F7374796C65732E786D6C504B0102140314000000080000002100D14D8BBC9001000028040000180000000000000000000000800168050000786C2F776F726B7368656574732F7368656574312E786D6C504B05060000000006000600800100002E0700000000') x JOIN enumeraciones e ON e.Codigo = 'TIPFIC.PLANTILLA';
-- Each in the group whose editor ucPlantillas opens it with: reports the designer (GRUPLA.INFORMES), workbooks the
-- sheet viewer (GRUPLA.XLSX), the receipts' letters GRUPLA.RECIBOS and each claim letter its recipient (TGS-DEST.*).
INSERT INTO plantillas (Codigo, Descripcion, idFichero, idGrupo, TipoListado)
SELECT LEFT(f.NombreFichero, CHAR_LENGTH(f.NombreFichero) - CHAR_LENGTH(SUBSTRING_INDEX(f.NombreFichero, '.', -1)) - 1), f.Descripcion, f.idFichero, g.idEnumeracion, 0
FROM ficheros f JOIN enumeraciones g ON g.Codigo = IF(f.NombreFichero LIKE '%.txt', 'GRUPLA.INFORMES', 'GRUPLA.XLSX')
WHERE f.NombreFichero LIKE '%.txt' OR (f.NombreFichero LIKE '%.xlsx' AND f.NombreFichero <> 'BALSIT.xlsx');
INSERT INTO plantillas (Codigo, Descripcion, Plantilla, idGrupo, TipoListado)
SELECT x.Codigo, x.Descripcion, x.Descripcion, g.idEnumeracion, 0
FROM (SELECT 'TSG-DEST.AGENTE' AS Codigo, 'Carta de siniestro al agente' AS Descripcion
  UNION ALL SELECT 'TSG-DEST.CONTRARIO', 'Carta de siniestro al contrario'
  UNION ALL SELECT 'TSG-DEST.TALLER', 'Carta de siniestro al taller'
  UNION ALL SELECT 'TSG-DEST.TOMADOR', 'Carta de siniestro al tomador'
  UNION ALL SELECT 'TSG-DEST.compania', 'Carta de siniestro a la compañía'
  UNION ALL SELECT 'CR.CB.CL', 'Recibo de baja'
  UNION ALL SELECT 'CR.CD.CL', 'Recibo domiciliado'
  UNION ALL SELECT 'CR.CPE.CL', 'Recibo de extorno pagado'
  UNION ALL SELECT 'IMPRECGEN', 'Recibo con importe'
  UNION ALL SELECT 'IMPRECGENC', 'Recibo con IBAN y pago por transferencia'
  UNION ALL SELECT 'REC-0037', 'Recibo de la compañía 0037') x
JOIN enumeraciones g ON g.Codigo = IF(x.Codigo LIKE 'TSG-DEST.%', REPLACE(x.Codigo, 'TSG-', 'TGS-'), 'GRUPLA.RECIBOS');
-- A claim letter (ucSiniestro's letter button) is merged from its action type's file; one letter type per recipient,
-- its file the recipient's letter, as its type's screen stores it (ucTipoGestionSiniestro: TIPFIC.TGS, TienePlantilla).
INSERT INTO ficheros (idTipo, NombreFichero, Descripcion, Fecha, Fichero)
SELECT t.idEnumeracion, CONCAT(p.Codigo, '.odt'), p.Descripcion, NOW(), p.Plantilla FROM plantillas p JOIN enumeraciones t ON t.Codigo = 'TIPFIC.TGS' WHERE p.Codigo LIKE 'TSG-DEST.%';
INSERT INTO tiposgestionsiniestros (Codigo, Descripcion, TienePlantilla, idClase, idDestinatario, idFichero)
SELECT REPLACE(p.Codigo, 'TSG-DEST.', 'CARTA.'), p.Descripcion, 1, c.idEnumeracion, p.idGrupo, f.idFichero
FROM plantillas p JOIN ficheros f ON f.NombreFichero = CONCAT(p.Codigo, '.odt') JOIN enumeraciones c ON c.Codigo = 'TGS-CLASE.CARTA' WHERE p.Codigo LIKE 'TSG-DEST.%';
-- The balance sheet (ucEjercicioContable action 3): an accounting report, its workbook a line per group of the chart.
INSERT INTO informescontables (Codigo, Descripcion, idFichero) SELECT 'BALSIT', f.Descripcion, f.idFichero FROM ficheros f WHERE f.NombreFichero = 'BALSIT.xlsx';
-- Its cells (ucEjercicioContable.GeneraInformeContable): the years in row 1, and beside each line of the workbook the balance
-- of the year (B) and of the year before (C) of the chart's groups, as the owner's chart of accounts holds them.
INSERT INTO celdasinformescontables (Columna, Fila, Hoja, NombreCampo, informescontables_idInforme)
SELECT x.Columna, x.Fila, 0, x.NombreCampo, i.idInforme
FROM (SELECT 'B' AS Columna, 1 AS Fila, 'Ejercicio' AS NombreCampo
  UNION ALL SELECT 'C', 1, 'EjercicioAnt'
  UNION ALL SELECT c.Columna, f.Fila, c.NombreCampo
    FROM (SELECT 3 AS Fila UNION ALL SELECT 4 UNION ALL SELECT 5 UNION ALL SELECT 6 UNION ALL SELECT 8 UNION ALL SELECT 9 UNION ALL SELECT 10) f
    CROSS JOIN (SELECT 'B' AS Columna, 'TotalSaldo' AS NombreCampo UNION ALL SELECT 'C', 'TotalSaldoEjAnt') c) x
JOIN informescontables i ON i.Codigo = 'BALSIT';
INSERT INTO cuentasceldasinformescontables (Factor, NumeroCuenta, SoloSiNegativo, SoloSiPositivo, celdasinformescontables_idCelda)
SELECT x.Factor, x.NumeroCuenta, x.SoloSiNegativo, x.SoloSiPositivo, c.idCelda
FROM (SELECT 3 AS Fila, '2' AS NumeroCuenta, 1 AS Factor, 0 AS SoloSiNegativo, 0 AS SoloSiPositivo
  UNION ALL SELECT 4, '3', 1, 0, 0
  UNION ALL SELECT 5, '4', 1, 0, 1
  UNION ALL SELECT 6, '5', 1, 0, 1
  UNION ALL SELECT 8, '1', -1, 0, 0
  UNION ALL SELECT 9, '4', -1, 1, 0
  UNION ALL SELECT 10, '5', -1, 1, 0) x
JOIN celdasinformescontables c ON c.Fila = x.Fila AND c.NombreCampo IN ('TotalSaldo', 'TotalSaldoEjAnt')
JOIN informescontables i ON i.idInforme = c.informescontables_idInforme AND i.Codigo = 'BALSIT';

-- Journal concepts, invoice series and mail accounts the jobs take by code.
INSERT INTO conceptosapuntes (Codigo, Concepto) VALUES ('001', 'FACTURACIÓN DE RECIBOS'), ('002', 'COMISIONES DE RECIBOS'), ('005', 'REMESA DE RECIBOS'), ('006', 'DEVOLUCIÓN DE RECIBOS'), ('007', 'LIQUIDACIÓN COMPAÑÍA'), ('008', 'COMISIONES COMPAÑÍA'), ('013', 'LIQUIDACIÓN AGENTES'), ('014', 'RETENCIONES IRPF'), ('028', 'PAGO A AGENTES');
INSERT INTO seriesfacturas (Serie, Descripcion) VALUES ('01', 'Facturas de agentes con IVA'), ('02', 'Facturas de agentes sin IVA');
INSERT INTO cuentascorreo (Codigo, Descripcion, UsaSSL) VALUES ('SEG.GENERALES', 'Seguros generales (configurar)', 1), ('SEG.AGRARIOS', 'Seguros agrarios (configurar)', 1), ('TORVATIX', 'Envío de SMS (configurar)', 1), ('ITSOFT', 'Envío de SMS de campañas (configurar)', 1);

-- The phases of policies as the insurers' EIAC files write them (dsc.FasesPolizas, read at log-in for the
-- policy import); the codes are the owner's to enter (ucGruposEnumeraciones), as FASP.<code>.
INSERT INTO gruposenumeraciones (Grupo, Descripcion, Oculto) VALUES ('FASP', 'Fases de pólizas (configurar)', 0);

-- Templates the jobs find by group and the seed lacked: the travel expense claim (group GRUPLA.LIQVIA) and
-- a cross-selling letter (group
-- GRUPLA.VENCRU, merged from its file; the letter editor of ucPlantillas reads its Plantilla), in the plain layout.
INSERT INTO ficheros (idTipo, NombreFichero, Descripcion, Fecha, Fichero)
SELECT e.idEnumeracion, CONCAT(x.Codigo, '.txt'), x.Descripcion, NOW(), CONCAT(x.Descripcion, x.Parametros)
FROM (SELECT 'LIQVIA' AS Codigo, 'Liquidación de viajes' AS Descripcion, CONCAT(CHAR(10), 'Parametro: Fecha') AS Parametros
  UNION ALL SELECT 'VENCRU', 'Oferta de seguros', '') x JOIN enumeraciones e ON e.Codigo = 'TIPFIC.PLANTILLA';
INSERT INTO plantillas (Codigo, Descripcion, idFichero, idGrupo, Plantilla, TipoListado)
SELECT x.Codigo, f.Descripcion, f.idFichero, g.idEnumeracion, IF(x.Codigo = 'VENCRU', f.Fichero, NULL), 0
FROM (SELECT 'LIQVIA' AS Codigo, 'GRUPLA.LIQVIA' AS Grupo UNION ALL SELECT 'VENCRU', 'GRUPLA.VENCRU') x
JOIN ficheros f ON f.NombreFichero = CONCAT(x.Codigo, '.txt') LEFT JOIN enumeraciones g ON g.Codigo = x.Grupo;

-- The VAT rates the supplier invoice (ucFacturaRecibida) offers read as numbers (ValorNumerico1), 21 % first.
UPDATE enumeraciones SET ValorNumerico1 = CAST(SUBSTRING(Codigo, 6) AS DECIMAL(5,2)), ValorNumerico2 = Orden WHERE Codigo LIKE 'PIVA.%';

-- The claim's description picker (ucSiniestro.BotonesYAlerta, dxwDescripcionesSiniestros) lists the group its fault names
-- (DESSINCA, DESSINCC, else DESSIN); the texts are the owner's.
INSERT INTO gruposenumeraciones (Grupo, Descripcion, Oculto) VALUES ('DESSIN', 'Descripciones de siniestros', 0),
  ('DESSINCA', 'Descripciones de siniestros con culpa del asegurado', 0), ('DESSINCC', 'Descripciones de siniestros con culpa del contrario', 0);
INSERT INTO enumeraciones (Codigo, Descripcion, Orden, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT CONCAT(g.Grupo, '.1'), '(configurar)', 1, g.idGrupoEnumeracion, 0, 0, 0, 0 FROM gruposenumeraciones g WHERE g.Grupo IN ('DESSIN', 'DESSINCA', 'DESSINCC');

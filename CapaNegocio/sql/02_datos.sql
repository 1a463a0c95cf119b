-- Rows the jobs need to run.

INSERT INTO parametro (codigo, descripcion, valor) VALUES
 ('001000', 'Plantilla HTML de las cartas', '<HTML><BODY BGCOLOR=''FFFFFF''><h3>[#TITULO#]</h3> [#CUERPO#] </BODY></HTML>'),
 ('008000', 'Clave del servicio de correo', 'clave-del-servicio')
ON CONFLICT (codigo) DO NOTHING;

INSERT INTO usuario (usuario, activo) VALUES ('ADMIN', true) ON CONFLICT (usuario) DO NOTHING;

INSERT INTO mail_facturacion (ramo) VALUES
 ('CARTERA UNO'), ('EPS'), ('SCTR'), ('VIDALEY'), ('ASISTENCIAMEDICA'), ('VEHICULOS'), ('3 D'),
 ('CASCOS'), ('DAÑOS PATRIMONIALES'), ('DESHONESTIDAD'), ('DOMICILIARIO'), ('MULTIRIESGO NEGOCIOS'),
 ('RESPONSABILIDAD CIVIL'), ('ROBO'), ('SOAT'), ('TODO RIESGO (CAR)'), ('TREC'),
 ('TRANSPORTE EXPORTACION'), ('TRANSPORTE IMPORTACION'), ('TRANSPORTE NACIONAL')
ON CONFLICT (ramo) DO NOTHING;

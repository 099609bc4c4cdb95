-- Seed data (SQLite). Dates are written as 'yyyy-MM-dd HH:mm:ss.fff', the format the SQL Server
-- stand-in gives DateTime parameters, so optimistic updates compare equal text.
-- Passwords: DESCrypt (built-in key) of admin123, operador123, inativo123.

INSERT INTO UsuarioManutencao (CodUsuarioManutencao, NomeUsuario, EmailUsuario, Senha, IndAtivo) VALUES
    (1, 'Administrador', 'admin@manutencao.example', 'D2zHJd55IWlpigJ33pyVhw==', 1),
    (2, 'Operador', 'operador@manutencao.example', 'PIfHYfsAZWMdA7K3VyJ3Yw==', 1),
    (3, 'Inativo', 'inativo@manutencao.example', '9ae2z0KEg1nZMMxqdH2e5g==', 0);

INSERT INTO Manutencao (CodManutencao, NomeManutencao, UrlManutencao) VALUES
    (1, 'Parâmetros', '/Parametros/List.aspx'),
    (2, 'Usuários da Manutenção', '/UsuarioManutencaos/List.aspx'),
    (3, 'Serviços', '/Servicos/List.aspx'),
    (4, 'Usuários do Site', '/Usuarios/List.aspx'),
    (5, 'Pedidos', '/Pedidos/List.aspx'),
    (6, 'Manutenções', '/Manutencaos/List.aspx'),
    (7, 'Planilha de comentários', '/xls/comentarios.xls');

INSERT INTO Permissao (CodUsuarioManutencao, CodManutencao) VALUES
    (1, 1),
    (1, 2),
    (1, 3),
    (1, 4),
    (1, 5),
    (1, 6),
    (1, 7),
    (2, 1),
    (2, 3),
    (2, 7);

INSERT INTO Parametros (CodParametro, NomeParametro, ValorParametro, DataAlteracao) VALUES
    (1, 'SmtpPorta', '25', '2026-01-01 09:00:00.000'),
    (2, 'EmailContato', 'contato@manutencao.example', '2026-01-02 09:00:00.000'),
    (3, 'ItensPorPagina', '10', '2026-01-03 09:00:00.000'),
    (4, 'DiasValidadePedido', '30', '2026-01-04 09:00:00.000'),
    (5, 'MensagemRodape', 'Manutenção Evimail', '2026-01-05 09:00:00.000');

INSERT INTO Servicos (CodServico, NomeServico, DescricaoServico, ValorServico, IndAtivo, DataInclusao, DataAlteracao) VALUES
    (1, 'Instalação 1', 'Serviço de instalação', 50.00, 1, '2026-01-01 09:00:00.000', '2026-01-04 14:00:00.000'),
    (2, 'Manutenção preventiva 1', 'Serviço de manutenção preventiva', 65.25, 1, '2026-01-02 09:00:00.000', '2026-01-05 14:01:00.000'),
    (3, 'Manutenção corretiva 1', 'Serviço de manutenção corretiva', 80.50, 1, '2026-01-03 09:00:00.000', '2026-01-06 14:02:00.000'),
    (4, 'Limpeza 1', 'Serviço de limpeza', 95.75, 1, '2026-01-04 09:00:00.000', '2026-01-07 14:03:00.000'),
    (5, 'Pintura 1', 'Serviço de pintura', 110.00, 1, '2026-01-05 09:00:00.000', '2026-01-08 14:04:00.000'),
    (6, 'Elétrica 1', 'Serviço de elétrica', 125.25, 1, '2026-01-06 09:00:00.000', '2026-01-09 14:05:00.000'),
    (7, 'Hidráulica 1', 'Serviço de hidráulica', 140.50, 0, '2026-01-07 09:00:00.000', '2026-01-10 14:06:00.000'),
    (8, 'Jardinagem 1', 'Serviço de jardinagem', 155.75, 1, '2026-01-08 09:00:00.000', '2026-01-11 14:07:00.000'),
    (9, 'Vistoria 1', 'Serviço de vistoria', 170.00, 1, '2026-01-09 09:00:00.000', '2026-01-12 14:08:00.000'),
    (10, 'Mudança 1', 'Serviço de mudança', 185.25, 1, '2026-01-10 09:00:00.000', '2026-01-13 14:09:00.000'),
    (11, 'Instalação 2', 'Serviço de instalação', 200.50, 1, '2026-01-11 09:00:00.000', '2026-01-14 14:10:00.000'),
    (12, 'Manutenção preventiva 2', 'Serviço de manutenção preventiva', 215.75, 1, '2026-01-12 09:00:00.000', '2026-01-15 14:11:00.000'),
    (13, 'Manutenção corretiva 2', 'Serviço de manutenção corretiva', 230.00, 1, '2026-01-13 09:00:00.000', '2026-01-16 14:12:00.000'),
    (14, 'Limpeza 2', 'Serviço de limpeza', 245.25, 0, '2026-01-14 09:00:00.000', '2026-01-17 14:13:00.000'),
    (15, 'Pintura 2', 'Serviço de pintura', 260.50, 1, '2026-01-15 09:00:00.000', '2026-01-18 14:14:00.000'),
    (16, 'Elétrica 2', 'Serviço de elétrica', 275.75, 1, '2026-01-16 09:00:00.000', '2026-01-19 14:15:00.000'),
    (17, 'Hidráulica 2', 'Serviço de hidráulica', 290.00, 1, '2026-01-17 09:00:00.000', '2026-01-20 14:16:00.000'),
    (18, 'Jardinagem 2', 'Serviço de jardinagem', 305.25, 1, '2026-01-18 09:00:00.000', '2026-01-21 14:17:00.000'),
    (19, 'Vistoria 2', 'Serviço de vistoria', 320.50, 1, '2026-01-19 09:00:00.000', '2026-01-22 14:18:00.000'),
    (20, 'Mudança 2', 'Serviço de mudança', 335.75, 1, '2026-01-20 09:00:00.000', '2026-01-23 14:19:00.000'),
    (21, 'Instalação 3', 'Serviço de instalação', 350.00, 0, '2026-01-21 09:00:00.000', '2026-01-24 14:20:00.000'),
    (22, 'Manutenção preventiva 3', 'Serviço de manutenção preventiva', 365.25, 1, '2026-01-22 09:00:00.000', '2026-01-25 14:21:00.000'),
    (23, 'Manutenção corretiva 3', 'Serviço de manutenção corretiva', 380.50, 1, '2026-01-23 09:00:00.000', '2026-01-26 14:22:00.000'),
    (24, 'Limpeza 3', 'Serviço de limpeza', 395.75, 1, '2026-01-24 09:00:00.000', '2026-01-27 14:23:00.000'),
    (25, 'Pintura 3', 'Serviço de pintura', 410.00, 1, '2026-01-25 09:00:00.000', '2026-01-28 14:24:00.000');

INSERT INTO Usuarios (CodUsuario, NomeUsuario, Login, DataNascimento, DataAlteracao, Cpf, IndAtivo) VALUES
    (1, 'Ana Souza', 'ana.souza', '1970-01-05 00:00:00.000', '2026-01-21 10:00:00.000', '100.200.300-10', 1),
    (2, 'Bruno Lima', 'bruno.lima', '1972-02-06 00:00:00.000', '2026-01-22 10:01:00.000', '101.201.301-11', 1),
    (3, 'Carla Dias', 'carla.dias', '1974-03-07 00:00:00.000', '2026-01-23 10:02:00.000', '102.202.302-12', 1),
    (4, 'Diego Alves', 'diego.alves', '1976-04-08 00:00:00.000', '2026-01-24 10:03:00.000', '103.203.303-13', 1),
    (5, 'Elisa Rocha', 'elisa.rocha', '1978-05-09 00:00:00.000', '2026-01-25 10:04:00.000', '104.204.304-14', 1),
    (6, 'Fábio Nunes', 'fabio.nunes', '1980-06-10 00:00:00.000', '2026-01-26 10:05:00.000', '105.205.305-15', 1),
    (7, 'Gabriela Melo', 'gabriela.melo', '1982-07-11 00:00:00.000', '2026-01-27 10:06:00.000', '106.206.306-16', 1),
    (8, 'Heitor Reis', 'heitor.reis', '1984-08-12 00:00:00.000', '2026-01-28 10:07:00.000', '107.207.307-17', 1),
    (9, 'Isabela Cruz', 'isabela.cruz', '1986-09-13 00:00:00.000', '2026-01-29 10:08:00.000', '108.208.308-18', 1),
    (10, 'João Pinto', 'joão.pinto', '1988-10-14 00:00:00.000', '2026-01-30 10:09:00.000', '109.209.309-19', 1),
    (11, 'Karina Luz', 'karina.luz', '1990-11-15 00:00:00.000', '2026-01-31 10:10:00.000', '110.210.310-20', 1),
    (12, 'Lucas Prado', 'lucas.prado', '1992-12-16 00:00:00.000', '2026-02-01 10:11:00.000', '111.211.311-21', 0);

INSERT INTO TelefonesUsuarios (CodTelefoneUsuario, DDD, Telefone, DataInclusao, DataAlteracao, TipoTelefone, IndPrincipal, CodUsuario) VALUES
    (1, '11', '32145566', '2026-01-03 09:00:00.000', '2026-01-03 09:00:00.000', 'Residencial', 1, 1),
    (2, '11', '987654321', '2026-01-04 09:00:00.000', '2026-01-06 09:00:00.000', 'Celular', 0, 1),
    (3, '11', '30301010', '2026-01-05 09:00:00.000', '2026-01-05 09:00:00.000', 'Comercial', 0, 1),
    (4, '21', '998877665', '2026-01-07 09:00:00.000', '2026-01-07 09:00:00.000', 'Celular', 1, 2),
    (5, '31', '33445566', '2026-01-08 09:00:00.000', '2026-01-09 09:00:00.000', 'Residencial', 1, 3);

INSERT INTO EnderecosUsuarios (CodEnderecoUsuario, Logradouro, Numero, Complemento, Bairro, Cidade, UF, CEP, CodUsuario) VALUES
    (1, 'Rua das Flores', '120', 'Apto 31', 'Centro', 'São Paulo', 'SP', '01001-000', 1),
    (2, 'Avenida Paulista', '1500', NULL, 'Bela Vista', 'São Paulo', 'SP', '01310-100', 1),
    (3, 'Rua do Catete', '45', NULL, 'Catete', 'Rio de Janeiro', 'RJ', '22220-000', 2),
    (4, 'Rua da Bahia', '800', 'Sala 2', 'Centro', 'Belo Horizonte', 'MG', '30160-011', 3);

INSERT INTO UsuarioEmails (CodUsuarioEmail, EnderecoEmail, IndPrincipal, CodUsuario) VALUES
    (1, 'ana.souza@exemplo.example', 1, 1),
    (2, 'ana@trabalho.example', 0, 1),
    (3, 'bruno.lima@exemplo.example', 1, 2),
    (4, 'carla.dias@exemplo.example', 1, 3);

INSERT INTO Emails (CodEmail, Assunto, Corpo, Remetente, DataEnvio, IndEnviado) VALUES
    (1, 'Confirmação de pedido', 'Seu pedido foi recebido.', 'pedidos@manutencao.example', '2026-01-31 08:00:00.000', 1),
    (2, 'Boletim mensal', 'Novidades do mês.', 'contato@manutencao.example', '2026-02-01 09:00:00.000', 1),
    (3, 'Lembrete de pagamento', 'Seu pagamento vence amanhã.', 'financeiro@manutencao.example', '2026-02-02 10:00:00.000', 0),
    (4, 'Pesquisa de satisfação', NULL, 'contato@manutencao.example', '2026-02-03 11:00:00.000', 0);

INSERT INTO EmailAnexos (CodEmailAnexo, NomeArquivo, TamanhoBytes, CodEmail) VALUES
    (1, 'pedido.pdf', 48213, 1),
    (2, 'termos.pdf', 10240, 1),
    (3, 'boletim.pdf', 88000, 2);

INSERT INTO EmailDestinatarios (CodEmailDestinatario, NomeDestinatario, EnderecoEmail, IndLido, CodEmail) VALUES
    (1, 'Ana Souza', 'ana.souza@exemplo.example', 1, 1),
    (2, 'Bruno Lima', 'bruno.lima@exemplo.example', 0, 1),
    (3, 'Carla Dias', 'carla.dias@exemplo.example', 1, 1),
    (4, 'Diego Alves', 'diego.alves@exemplo.example', 0, 2),
    (5, 'Ana Souza', 'ana.souza@exemplo.example', 0, 3);

INSERT INTO Pedidos (CodPedido, DataPedido, QuantidadeItens, ValorTotal, Situacao, IndPago, CodUsuario) VALUES
    (1, '2026-02-10 09:00:00.000', 3, 350.00, 'Entregue', 1, 1),
    (2, '2026-02-11 09:00:00.000', 2, 180.50, 'Enviado', 1, 2),
    (3, '2026-02-12 09:00:00.000', 1, 75.00, 'Aberto', 0, 1),
    (4, '2026-02-13 09:00:00.000', 2, 420.00, 'Aberto', 0, 3),
    (5, '2026-02-14 09:00:00.000', 1, 99.90, 'Cancelado', 0, 4),
    (6, '2026-02-15 09:00:00.000', 4, 610.00, 'Enviado', 1, 5);

INSERT INTO PedidoItens (CodPedidoItem, Descricao, Quantidade, ValorUnitario, CodPedido) VALUES
    (1, 'Filtro de água', 1, 150.00, 1),
    (2, 'Torneira', 2, 75.00, 1),
    (3, 'Vedante', 1, 50.00, 1),
    (4, 'Lâmpada LED', 5, 20.10, 2),
    (5, 'Interruptor', 1, 80.00, 2),
    (6, 'Tinta 3,6 L', 1, 75.00, 3),
    (7, 'Cabo 10 m', 2, 210.00, 4),
    (8, 'Mangueira', 1, 99.90, 5),
    (9, 'Kit ferramentas', 4, 152.50, 6);

INSERT INTO PedidoPagamentos (CodPedidoPagamento, FormaPagamento, Valor, DataPagamento, CodPedido) VALUES
    (1, 'Cartão de crédito', 200.00, '2026-02-10 15:00:00.000', 1),
    (2, 'Boleto', 150.00, '2026-02-11 15:00:00.000', 1),
    (3, 'Pix', 180.50, '2026-02-11 16:00:00.000', 2),
    (4, 'Cartão de débito', 610.00, '2026-02-15 12:00:00.000', 6);

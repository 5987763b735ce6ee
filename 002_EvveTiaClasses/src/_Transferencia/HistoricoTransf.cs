/*
 * Keeps a history of stock transfers between stores, with one row per product of a transfer.
 * OrganizarHistoricoTransf loads the transfer's products and pairs each one with the transfer
 * header. Each resulting record goes through Salvar, which picks insert, update or delete from the
 * persistence option. All three paths pass the object to DbHelper's generic object persistence,
 * which works from the Coluna attributes.
 */
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Linq;

namespace EvveTia.Classes._Transferencia
{
    public class HistoricoTransf
    {
        /// <summary>
        /// The key is transfer, origin store, destination store, product and status together.
        /// Inserting the same product again under a different status therefore adds a new row
        /// instead of clashing with the earlier one.
        /// </summary>
        [Coluna(CHAVE_PRIMARIA = true)]
        public long Codtransf { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodLojaOrigem { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodLojaDestino { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public long CodProduto { get; set; }
        public int Quantidade { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public eStatusTransfProduto StatusTransfProduto { get; set; }
        public eTipoTransf TipoTransf { get; set; }        
        public DateTime DataGravacao { get; set; }

        /// <summary>
        /// The status comes from the transfer header, not from the product line, so every product
        /// of a transfer is recorded with the same status. DataGravacao is set to the local time at
        /// conversion.
        /// </summary>
        private static HistoricoTransf ConvertTransfToHistoricoTransf(Transf transf, TransfProduto transfProduto)
        {
            if (transf == null) throw new Exception("ConvertTransfToHistoricoTransf(Transf transf, TransfProduto transfProduto): transf não fornecida.");           
            if (transfProduto == null) throw new Exception("ConvertTransfToHistoricoTransf(Transf transf, TransfProduto transfProduto): transfProduto não fornecido.");

            return new HistoricoTransf()
            {
                CodLojaDestino = transfProduto.CodLojaDestino,
                CodLojaOrigem = transfProduto.CodLojaOrigem,
                Quantidade = transfProduto.Qtde,
                TipoTransf = transf.TipoTransf,
                CodProduto = transfProduto.CodProduto,                
                Codtransf = transf.CodTransf,
                StatusTransfProduto = transf.Status,
                DataGravacao = DateTime.Now
            };
        }

        public static void OrganizarHistoricoTransf(Transf transf, eTipoPersistencia persistencia)
        {
            if (transf == null) throw new Exception("OrganizarHistoricoTransf(Transf transf): transf não fornecida.");

            List<TransfProduto> transfProdutos = TransfProduto.GetTransfProdutos(transf);

            // A transfer with no products is rejected before anything is saved.
            if (transfProdutos.Count <= 0) throw new Exception("OrganizarHistoricoTransf(Transf transf): produtos não encontrados.");

            // Each product is converted and saved with its own DbHelper call; no shared command
            // list is built across products.
            foreach (var item in transfProdutos)
            {
                Salvar(ConvertTransfToHistoricoTransf(transf, item), persistencia);
            }
        }

        /// <summary>
        /// Only Inserir, Alterar and Deletar are handled; any other value throws
        /// ArgumentOutOfRangeException.
        /// </summary>
        private static int Salvar(HistoricoTransf historicoTransf, eTipoPersistencia persistencia)
        {
            switch (persistencia)
            {
                case eTipoPersistencia.Inserir:
                    return Inserir(historicoTransf);
                case eTipoPersistencia.Alterar:
                    return Editar(historicoTransf);                 
                case eTipoPersistencia.Deletar:
                    return Deletar(historicoTransf);
                default:
                    throw new ArgumentOutOfRangeException(nameof(persistencia), persistencia, null);
            }
        }

        /// <summary>
        /// Uses the overload without a persistence argument, unlike Editar and Deletar, which pass
        /// the option explicitly.
        /// </summary>
        private static int Inserir(HistoricoTransf historicoTransf)
        {
            return new DbHelper().ExecuteNonQueryObjeto<HistoricoTransf>(historicoTransf);
        }

        private static int Editar(HistoricoTransf historicoTransf)
        {
            return new DbHelper().ExecuteNonQueryObjeto<HistoricoTransf>(historicoTransf, eTipoPersistencia.Alterar);
        }

        private static int Deletar(HistoricoTransf historicoTransf)
        {
            return new DbHelper().ExecuteNonQueryObjeto<HistoricoTransf>(historicoTransf, eTipoPersistencia.Deletar);
        }
    }

}

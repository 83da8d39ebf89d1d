' Objectos que comportam informacao de um licenca no
' repositorio de licencas de cada empresa que adquire
' licencas.
Namespace LicensingObjects
#Region " ENUMS "
    ''' <summary>
    ''' Enumeracao de estados possivies da licenca
    ''' </summary>
    Public Enum eLicenseStatus
        ''' <summary>
        ''' Values are numbered from 0 in declared order, so LocalReadError is 0. If a status is
        ''' stored or sent as a number, reordering or inserting members changes its meaning, so add
        ''' new members at the end.
        ''' </summary>
        LocalReadError
        Unregistered
        Valid
        Expired
        Demo
        Demo_Expired
        Blocked_Machine
        Blocked_License_Use_To_This_Machine
        Blocked_License
    End Enum

    ''' <summary>
    ''' Enumeracao de estados possiveis de um processo de registo
    ''' </summary>
    Public Enum eRegistrationStatus
        ''' <summary>
        ''' None is 0, so it is the value of a field of this type that was never assigned.
        ''' </summary>
        None
        Refused
        Accept
        Aborted
        Complete
        Incomplete
    End Enum

    ''' <summary>
    ''' Enumeracao de estados dos updates do software
    ''' </summary>
    Public Enum eUpdateStatus
        ''' <summary>
        ''' Active is 0, so an update status that was never assigned reads as Active.
        ''' </summary>
        Active
        Inactive
        Expired
    End Enum
#End Region

End Namespace

' Objectos que comportam informacao de uma actualizacao
' de software previamente instalado.
Namespace UpdatingObjects
#Region " ENUMS "
    ''' <summary>
    ''' Conjunto de possiveis mensagens de estado da 
    ''' actualização.
    ''' </summary>
    Public Enum eMessages
        ''' <summary>
        ''' A Actualização foi completada com Sucesso
        ''' </summary>
        Update_Complete
        ''' <summary>
        ''' Foi iniciado o Processo de Efectuar o Rollback da Actualização
        ''' </summary>
        Update_RollBack
        ''' <summary>
        ''' Não foi bem sucedida a função de rollback e as alterações já foram efectuadas com sucesso pelo projecto de actualização.
        ''' Para resolver o problema, podera apagar o ficheiro de actualização criado a nivel da aplicação e 
        ''' typicamente existirá uma cópia da(s) versão(ões) que se estava a tentar actualizar no directorio de rollback.
        ''' </summary>
        Update_Rollback_Failed
        ''' <summary>
        ''' These four messages follow the rollback messages in numbering. Update_Complete is 0.
        ''' </summary>
        Privilege_Request_To_Start_Application
        No_Privileges_Granted
        Application_Already_Updating
        Couldnt_Create_Rollback_Folder
    End Enum
#End Region
End Namespace

Namespace [Interface]
    ''' <summary>
    ''' Interface que permite gerir uma licença a nivel de edição 
    ''' de software. Cada implementação pode ser customizada, 
    ''' diferenciando o sistema onde é instalada.
    ''' </summary>
    ''' <remarks>Cada Implementação é única e contem dados 
    ''' especificos a cada cliente.</remarks>
    Public Interface ILicenseManager

        ''' <summary>
        ''' Defines the Procedure that processes the Updates attempting to complete them
        ''' </summary>
        Sub HasUpdates(ByRef updFunc As UpdateProcedure)
        ''' <summary>
        ''' Retorna um objecto preenchido com as informações associadas
        ''' a licença instalada.
        ''' </summary>
        ''' <returns>LicenseInfo, um objecto que armazena informação 
        ''' acerca desta
        ''' licença</returns>
        ''' <remarks>Não endereça as questões de segurança.</remarks>
        Function LoadLocalLicenseData() As LicensingObjects.LicenseInfo

        ''' <summary>
        ''' Processo de validação da Licença Local, invocado normalmente 
        ''' no início de uma execução da aplicação.
        ''' </summary>
        ''' <param name="lic">Objecto de Identificação da Licença</param>
        ''' <returns>Um Boleano indicador da validade da licença.</returns>
        ''' <remarks>Nem deve executar tarefas de registo.</remarks>
        Function LocalLicenseValidation(ByRef lic As LicensingObjects.LicenseInfo) As Boolean
        ''' <summary>
        ''' Processo de Registo de uma Licença. 
        ''' </summary>
        ''' <returns>Um Boleano que indica se existe ou não a intenção de efectuar registo nesta altura.</returns>
        ''' <remarks>Não Necessariamente tem que existir o 
        ''' passo de informar o tipo de Registo que o 
        ''' utilizador deseja efectuar</remarks>
        Function DesireRegistration() As Boolean


        ''' <summary>
        ''' Processo de Validação Online da Licença com recurso ao repositorio, para tal invoca o Servico Web
        ''' </summary>
        ''' <returns>Objecto que guarda a informação necessária para efectuar a 
        ''' validação da instalação em Renting.</returns>
        ''' <remarks>Necessáriamente deve endereçar questões de 
        ''' segurança.</remarks>
        Function RequestOnlineRegistrationData() As LicensingObjects.LicenseInfo
        ''' <summary>
        ''' Processo de Validação Offline da Licença 
        ''' </summary>
        ''' <param name="lic">Objecto que guarda a informação necessária para efectuar a 
        ''' validação da instalação em Renting.</param>
        ''' <remarks>Necessáriamente deve endereçar questões de 
        ''' segurança.</remarks>
        Sub SaveLocalLicenseData(ByRef lic As LicensingObjects.LicenseInfo)
        ''' <summary>
        ''' Processo de Preenchimento de um Formulário que 
        ''' requere informação manual
        ''' do Utilizador da Licença.
        ''' </summary>
        ''' <returns>Objecto que guarda a informação 
        ''' necessária para efectuar a
        ''' validação da instalação em Modo Manual.</returns>
        ''' <remarks>Deverá ser traduzido no Preenchimento de 
        ''' um formulário que permite ao utilizador installdor 
        ''' obter a Chave de Registo Off-Line. A menos que o 
        ''' sistema tenha capacidade para obter essa chave 
        ''' sem intervenção humana.</remarks>
        Function RequestOfflineRegistrationData() As LicensingObjects.LicenseInfo
        ''' <summary>
        ''' Processo de Remoção informação de Licenciamento. 
        ''' </summary>
        ''' <returns>Um Boleano Indicador do estado de 
        ''' execução do método.</returns>
        ''' <remarks>Não deve endereçar questões de segurança 
        ''' pois as mesmas estão salvaguardadas a montante e a 
        ''' jusante do método.</remarks>
        Function CleanLocalLicenseData() As Boolean
        ''' <summary>
        ''' Processo de Registo da Actividade. 
        ''' </summary>
        ''' <param name="args">Objecto de Identificação do Repositorio local de Licenças.</param>
        ''' <remarks>Nem Sempre deve existir actividade nesta fase de LicenseInfo</remarks>
        Sub LicenseNotify(ByRef args As LicensingObjects.LicenseNotifyArgs)
        ''' <summary>
        ''' Processo de Terminação do Programa. 
        ''' </summary>
        ''' <remarks>Não deve Terminar Quaisquer Tarefas.</remarks>
        Sub TerminateApplication()
        ''' <summary>
        ''' This is the update-path counterpart of DesireRegistration. It returns a yes-or-no
        ''' decision, not the result of an update.
        ''' </summary>
        Function DesireMandatoryUpdates() As Boolean
        ''' <summary>
        ''' Because the parameter is ByRef, the implementation may replace the caller's args object,
        ''' not only change its fields.
        ''' </summary>
        Sub UpdateNotify(ByRef args As UpdatingObjects.UpdateNotifyArgs)
    End Interface

    ''' <summary>
    ''' Structure Reference for a Function that processes/executes an update
    ''' </summary>
    Public Delegate Sub UpdateProcedure(ByRef lm As ILicenseManager)
End Namespace

Option Strict On
Option Explicit On

Imports System

Namespace My.Resources

    '''<summary>
    '''  Une classe de ressource fortement typée destinée, entre autres, à la consultation des chaînes localisées.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module lang

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Retourne l'instance ResourceManager mise en cache utilisée par cette classe.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("RemoteDisplayMessage.lang", GetType(lang).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Remplace la propriété CurrentUICulture du thread actuel pour toutes
        '''  les recherches de ressources à l'aide de cette classe de ressource fortement typée.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        '''<summary>
        '''  Recherche une chaîne localisée semblable à Adresse IP.
        '''</summary>
        Friend ReadOnly Property AdresseIP() As String
            Get
                Return ResourceManager.GetString("AdresseIP", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Recherche une chaîne localisée semblable à Annuler.
        '''</summary>
        Friend ReadOnly Property Annuler() As String
            Get
                Return ResourceManager.GetString("Annuler", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Recherche une chaîne localisée semblable à Cacher.
        '''</summary>
        Friend ReadOnly Property Cacher() As String
            Get
                Return ResourceManager.GetString("Cacher", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Recherche une chaîne localisée semblable à Connexion réseau.
        '''</summary>
        Friend ReadOnly Property ConnexionReseau() As String
            Get
                Return ResourceManager.GetString("ConnexionReseau", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Recherche une chaîne localisée semblable à Effacer.
        '''</summary>
        Friend ReadOnly Property Effacer() As String
            Get
                Return ResourceManager.GetString("Effacer", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Recherche une chaîne localisée semblable à Effacer un message.
        '''</summary>
        Friend ReadOnly Property EffacerMessage() As String
            Get
                Return ResourceManager.GetString("EffacerMessage", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Recherche une chaîne localisée semblable à Enregistrer le message après l'envoi.
        '''</summary>
        Friend ReadOnly Property EnregistrerMessageApresEnvoi() As String
            Get
                Return ResourceManager.GetString("EnregistrerMessageApresEnvoi", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Recherche une chaîne localisée semblable à Enregistrer sous.
        '''</summary>
        Friend ReadOnly Property EnregistrerSous() As String
            Get
                Return ResourceManager.GetString("EnregistrerSous", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Recherche une chaîne localisée semblable à Envoyer.
        '''</summary>
        Friend ReadOnly Property Envoyer() As String
            Get
                Return ResourceManager.GetString("Envoyer", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Recherche une chaîne localisée semblable à Envoyer un message.
        '''</summary>
        Friend ReadOnly Property EnvoyerMessage() As String
            Get
                Return ResourceManager.GetString("EnvoyerMessage", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Recherche une chaîne localisée semblable à Envoyer un message caché.
        '''</summary>
        Friend ReadOnly Property EnvoyerMessageCacher() As String
            Get
                Return ResourceManager.GetString("EnvoyerMessageCacher", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Recherche une chaîne localisée semblable à Envoyer un message urgent.
        '''</summary>
        Friend ReadOnly Property EnvoyerMessageUrgent() As String
            Get
                Return ResourceManager.GetString("EnvoyerMessageUrgent", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Recherche une chaîne localisée semblable à Erreur.
        '''</summary>
        Friend ReadOnly Property Erreur() As String
            Get
                Return ResourceManager.GetString("Erreur", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Recherche une chaîne localisée semblable à Fichier texte.
        '''</summary>
        Friend ReadOnly Property FichierTexte() As String
            Get
                Return ResourceManager.GetString("FichierTexte", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Recherche une chaîne localisée semblable à Heure.
        '''</summary>
        Friend ReadOnly Property Heure() As String
            Get
                Return ResourceManager.GetString("Heure", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Recherche une chaîne localisée semblable à Historique des messages.
        '''</summary>
        Friend ReadOnly Property HistoriqueMessages() As String
            Get
                Return ResourceManager.GetString("HistoriqueMessages", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Recherche une chaîne localisée semblable à Historique des drapeaux jaunes.
        '''</summary>
        Friend ReadOnly Property HistoriqueTemps() As String
            Get
                Return ResourceManager.GetString("HistoriqueTemps", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Recherche une chaîne localisée semblable à Info.
        '''</summary>
        Friend ReadOnly Property Info() As String
            Get
                Return ResourceManager.GetString("Info", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Recherche une chaîne localisée semblable à Langue.
        '''</summary>
        Friend ReadOnly Property Langue() As String
            Get
                Return ResourceManager.GetString("Langue", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Recherche une chaîne localisée semblable à Message.
        '''</summary>
        Friend ReadOnly Property Message() As String
            Get
                Return ResourceManager.GetString("Message", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Recherche une chaîne localisée semblable à Message à envoyer.
        '''</summary>
        Friend ReadOnly Property MessageEnvoyer() As String
            Get
                Return ResourceManager.GetString("MessageEnvoyer", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Recherche une chaîne localisée semblable à Messages enregistrés.
        '''</summary>
        Friend ReadOnly Property MessagesEnregistres() As String
            Get
                Return ResourceManager.GetString("MessagesEnregistres", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Recherche une chaîne localisée semblable à Une erreur est survenue..
        '''</summary>
        Friend ReadOnly Property MsgErreurSurvenue() As String
            Get
                Return ResourceManager.GetString("MsgErreurSurvenue", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Recherche une chaîne localisée semblable à Les détails suivants ont été écrits dans le journal :.
        '''</summary>
        Friend ReadOnly Property MsgErreurSurvenue2() As String
            Get
                Return ResourceManager.GetString("MsgErreurSurvenue2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Recherche une chaîne localisée semblable à Voulez-vous quitter le logiciel ?.
        '''</summary>
        Friend ReadOnly Property MsgQuitterLogiciel() As String
            Get
                Return ResourceManager.GetString("MsgQuitterLogiciel", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Recherche une chaîne localisée semblable à Numéro de ligne.
        '''</summary>
        Friend ReadOnly Property NumeroLigne() As String
            Get
                Return ResourceManager.GetString("NumeroLigne", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Recherche une chaîne localisée semblable à OK.
        '''</summary>
        Friend ReadOnly Property OK() As String
            Get
                Return ResourceManager.GetString("OK", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Recherche une chaîne localisée semblable à Paramètres.
        '''</summary>
        Friend ReadOnly Property Parametres() As String
            Get
                Return ResourceManager.GetString("Parametres", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Recherche une chaîne localisée semblable à Port.
        '''</summary>
        Friend ReadOnly Property Port() As String
            Get
                Return ResourceManager.GetString("Port", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Recherche une chaîne localisée semblable à Question.
        '''</summary>
        Friend ReadOnly Property Question() As String
            Get
                Return ResourceManager.GetString("Question", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Recherche une chaîne localisée semblable à Répertoire des messages.
        '''</summary>
        Friend ReadOnly Property RepertoireMessages() As String
            Get
                Return ResourceManager.GetString("RepertoireMessages", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Recherche une chaîne localisée semblable à Secteur.
        '''</summary>
        Friend ReadOnly Property Secteur() As String
            Get
                Return ResourceManager.GetString("Secteur", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Recherche une chaîne localisée semblable à Sélectionner un message....
        '''</summary>
        Friend ReadOnly Property SelectionnerMessage() As String
            Get
                Return ResourceManager.GetString("SelectionnerMessage", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Recherche une chaîne localisée semblable à Touche Entrée.
        '''</summary>
        Friend ReadOnly Property ToucheEntree() As String
            Get
                Return ResourceManager.GetString("ToucheEntree", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Recherche une chaîne localisée semblable à Type.
        '''</summary>
        Friend ReadOnly Property Type() As String
            Get
                Return ResourceManager.GetString("Type", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Recherche une chaîne localisée semblable à Urgent.
        '''</summary>
        Friend ReadOnly Property Urgent() As String
            Get
                Return ResourceManager.GetString("Urgent", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
